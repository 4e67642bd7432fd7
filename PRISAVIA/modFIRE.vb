Option Explicit On

Imports lorvara_ec_commonLib.ec_Utils
Imports lorvara_ec_commonLib
Imports lorvara_ec_commonLib.vb6

Imports PRISAVIA.modGLB
Imports PRISAVIA.modUTIL
Imports mb.tools.stconv

Module modFIRE

    ''' <summary>
    ''' Selects which family of temperature fits the Euro routines use: detA picks the C or D rib
    ''' and cover fits and the EE or FF bar fits, while every other value falls to the A rib and
    ''' cover fits and the CC or DD bar fits.
    ''' </summary>
    Public Enum en_deck_detail
        detA = 1
        detB = 2
        detC = 3
        detD = 4
    End Enum

    ''' <summary>
    ''' Returns the bar temperature by choosing the AA fit when Slab.type is 0 and the BB fit
    ''' otherwise. The fire period comes from the shared Fire.prd, so a period other than 30, 60, 90
    ''' or 120 makes either fit return 0.
    ''' </summary>
    Public Function Euro225BarTemp(ByVal Sigma As Single, ByVal x As Single) As Single
        Dim tr1 As Single = Single.NaN
        Dim fr As Integer = Fire.prd
        If Slab.type = 0 Then
            tr1 = theta_bar_225_AA(Sigma, x, fr)
        Else
            tr1 = theta_bar_225_BB(Sigma, x, fr)
        End If
        Euro225BarTemp = tr1
    End Function

    ''' <summary>
    ''' Quadratic temperature fit tCr = a*x^2 - b*sigma^p*x + c for each fire period. tr1 is the x
    ''' at which that quadratic reaches its minimum, b*sigma^p/(2a), with 2a folded into the divisor
    ''' (0.138 = 2*0.069). Clamping x at tr1 keeps the temperature from rising again for bars
    ''' further from the exposed face. Periods outside the four cases leave tCr at its default 0.
    ''' </summary>
    Public Function theta_bar_225_AA(ByVal sigma As Single, ByVal x As Single, ByVal fr As Integer) As Single
        Dim tCr As Single, tr1 As Single = Single.NaN
        Select Case fr
            Case 30
                tr1 = 14.3 * sigma ^ (-0.05) / 0.138
                ' Example: fr = 30 and sigma = 1 give tr1 = 14.3/0.138, about 103.6. An x of 120
                ' is cut to 103.6, and tCr = 0.069*103.6^2 - 14.3*103.6 + 830, about 89, the
                ' lowest point of the curve.
                If tr1 <= x Then x = tr1
                tCr = 0.069 * x ^ 2 - 14.3 * sigma ^ (-0.05) * x + 830
            Case 60
                tr1 = 14 * sigma ^ (-0.05) / 0.104
                If tr1 <= x Then x = tr1
                tCr = 0.052 * x ^ 2 - 14 * sigma ^ (-0.05) * x + 1095
            Case 90
                tr1 = 11.4 * sigma ^ (-0.03) / 0.062
                If tr1 <= x Then x = tr1
                tCr = 0.031 * x ^ 2 - 11.4 * sigma ^ (-0.03) * x + 1220
            Case 120
                tr1 = 8.1 * sigma ^ (-0.01) / 0.03
                If tr1 <= x Then x = tr1
                tCr = 0.015 * x ^ 2 - 8.1 * sigma ^ (-0.01) * x + 1200
        End Select
        theta_bar_225_AA = tCr
    End Function

    ''' <summary>
    ''' Same vertex-clamped quadratic scheme as theta_bar_225_AA with a second set of coefficients.
    ''' The 120-minute case has the same coefficients in both functions, so only the 30, 60 and 90
    ''' minute results differ.
    ''' </summary>
    Public Function theta_bar_225_BB(ByVal sigma As Single, ByVal x As Single, ByVal fr As Integer) As Single
        Dim tCr As Single, tr1 As Single = Single.NaN
        Select Case fr
            Case 30
                tr1 = 14.9 * sigma ^ (-0.05) / 0.138
                If tr1 <= x Then x = tr1
                tCr = 0.069 * x ^ 2 - 14.9 * sigma ^ (-0.05) * x + 890
            Case 60
                tr1 = 13.6 * sigma ^ (-0.05) / 0.096
                If tr1 <= x Then x = tr1
                tCr = 0.048 * x ^ 2 - 13.6 * sigma ^ (-0.05) * x + 1105
            Case 90
                tr1 = 10.6 * sigma ^ (-0.03) / 0.052
                If tr1 <= x Then x = tr1
                tCr = 0.026 * x ^ 2 - 10.6 * sigma ^ (-0.03) * x + 1225
            Case 120
                tr1 = 8.1 * sigma ^ (-0.01) / 0.03
                If tr1 <= x Then x = tr1
                tCr = 0.015 * x ^ 2 - 8.1 * sigma ^ (-0.01) * x + 1200
        End Select
        theta_bar_225_BB = tCr
    End Function

    ''' <summary>
    ''' Sagging fire resistance for the special slab detail. The bar temperature is taken at
    ''' distance Bar.yr with sigma derived from Slab.h, EuroBarStrength turns it into a strength
    ''' factor, and the reduced bar force times its lever arm to the centre of the compression block
    ''' gives the moment. Depths and strengths come from the arguments, while Slab.h, Bar.yr and
    ''' Deck.st come from shared objects, so both must describe the same slab.
    ''' </summary>
    Sub EuroFire225(ByVal fc As Single, ByVal barpy As Single, ByVal slabdepth As Single, ByVal conc_type As Single, ByVal dia_sag As Single, ByRef mfisag As Single)
        'This Subroutine applies to special slab details (see LORVARA P354) only
        'AA: Corrugations transverse to beam
        'BB: Corrugations parallel to beam
        'INPUT
        'fc:    Concrete cube strength (MPa)
        'barpy: Bottom reinforcing bar's yield strength (MPa)
        'slabdepth:    Total slab depth (mm)
        'dia_sag:      Bottom reinforcing bar diameter (mm)
        'conc_type:    Concrete type: normal weight (0) or lightweight (1)
        'OUTPUT
        'mfisag:   Fire sagging allowable moment (kNm/m)

        Dim sigma As Single
        ' sigma equals 1 when Slab.h is 250 and grows as the slab gets thinner; for example,
        ' Slab.h = 160 gives 1.5625^0.5 = 1.25. It feeds the sigma^p terms of the bar temperature
        ' fits.
        sigma = (250 / Slab.h) ^ 0.5
        ' Despite its name, fr here holds the bar distance Bar.yr, which Euro225BarTemp passes on
        ' as x. The fire period is read from Fire.prd inside Euro225BarTemp, not from this
        ' variable.
        Dim fr As Single = Bar.yr
        Dim theta_bar As Single
        theta_bar = Euro225BarTemp(sigma, fr)          'rebar temperature in fire
        Dim barpystrength As Single
        barpystrength = EuroBarStrength(theta_bar)                 'yield strength of rebar (MPa)
        Dim barforce_sag As Single
        ' Bar force in N: the bar area pi*d^2/4 times the yield strength times the temperature
        ' factor. In the EuroBarStrength table that factor stays at 1 up to 300 degrees.
        barforce_sag = Math.PI * (dia_sag ^ 2) * barpy * barpystrength / 4  'total rebar force (N)

        Dim effAxis_sag As Single
        ' Dividing the force by barpy and fc gives a value that is then used as a depth: half of
        ' it comes off the lever arm in x1.
        effAxis_sag = barforce_sag / barpy / fc     'effective bar area (mm^2) at bottom

        Dim x1 As Single = slabdepth - Bar.yr - 0.5 * effAxis_sag
        ' Moment per metre in kNm/m. N*mm is scaled by 1e-6 to kNm for one deck pitch, then
        ' divided by Deck.st/1000 to spread it over a metre. Example: d = 12, barpy = 500, factor
        ' 0.5 and fc = 30 give 28274 N and a block of 1.885. With slabdepth 130 and Bar.yr 30, x1
        ' = 99.06, and Deck.st = 300 gives about 2.80/0.3 = 9.34.
        mfisag = barforce_sag * x1 * 0.000001 / (Deck.st / 1000)
    End Sub

    ''' <summary>
    ''' Sagging and hogging fire moments for the special slab details, from polynomial fits. A fit
    ''' in the bar axis distance gives the bar temperature theta_tt, Barstrength turns it into a
    ''' factor for the sagging bar force, and a stepping search over the depth of the heated
    ''' compression zone balances the top mesh force for hogging. Only 60, 90 and 120 minutes have
    ''' fits. Deck.st supplies the rib pitch used to convert results per rib into results per metre.
    ''' </summary>
    Public Sub Fire225(ByRef fc As Single, ByRef slabdepth As Single, ByRef barpy As Single, ByRef meshpy As Single, ByRef conc_type As Single, ByRef fr As Single, ByRef mesh_area As Single, ByRef dia_sag As Single, ByRef axis As Single, ByRef cover As Single, ByRef mfisag As Single, ByRef mfihog As Single)
        'This Subroutine applies to special slab details (see LORVARA P354) only
        'AA: Corrugations transverse to beam
        'BB: Corrugations parallel to beam
        'INPUT
        'fc:    Concrete cube strength (MPa)
        'barpy: Bottom reinforcing bar's yield strength (MPa)
        'meshpy:    Top reinforcing mesh's yield strength (MPa)
        'slabdepth:    Total slab depth (mm)
        'dia_sag:      Bottom reinforcing bar diameter (mm)
        'conc_type:    Concrete type: normal weight (0) or lightweight (1)
        'fr:   Fire rating: 0, 30, 60, 90, 120 mins
        'cover:    Top concrete cover (mm)
        'axis: Bottom reinforcing distance from centoid of reinforcing to bottom concrete face (mm)
        'OUTPUT
        'mfisag:   Fire sagging allowable moment (kNm/m)
        'mfihog:   Fire hogging allowable moment (kNm/m)

        Dim theta_tt As Single
        Dim axis_hog As Single = 0.0#
        Dim theta_bar As Single
        Dim barpystrength As Single
        Dim Conc_density As Single
        Dim barforce_sag As Single
        Dim ConcForce_hog As Single
        Dim effAxis_sag As Single
        Dim effDepth_hog As Single
        Dim x As Single
        Dim Z_t_hog As Single
        Dim lev_arm_hog As Single
        Dim ReinfmntArea_mesh As Single

        mfisag = 0                             'initialize
        mfihog = 0                             'initialize

        If conc_type = 0 Then                           'concrete density as per N1090
            Conc_density = 2400
        Else
            Conc_density = 1900
        End If
        ' The 1900 density cases reuse the 2400 fits scaled by 0.9. Any other rating falls to
        ' theta_tt = 0, which Barstrength raises to 100.01 degrees, so the bar keeps full strength
        ' (factor 1).
        If fr = "60" And Conc_density = 2400 Then
            theta_tt = 0.0000035314 * axis ^ 4 - 0.0020679 * axis ^ 3 + 0.4444 * axis ^ 2 - 42.213 * axis + 1619.4      'top concrete temperature when t=60 min and bar position is as given
        ElseIf fr = "60" And Conc_density = 1900 Then
            theta_tt = 0.9 * (0.0000035314 * axis ^ 4 - 0.0020679 * axis ^ 3 + 0.4444 * axis ^ 2 - 42.213 * axis + 1619.4)
        ElseIf fr = "90" And Conc_density = 2400 Then
            theta_tt = 0.0000040307 * axis ^ 4 - 0.0021501 * axis ^ 3 + 0.42087 * axis ^ 2 - 38.397 * axis + 1690.6
        ElseIf fr = "90" And Conc_density = 1900 Then
            theta_tt = 0.9 * (0.0000040307 * axis ^ 4 - 0.0021501 * axis ^ 3 + 0.42087 * axis ^ 2 - 38.397 * axis + 1690.6)
        ElseIf fr = "120" And Conc_density = 2400 Then
            theta_tt = 0.0000027279 * axis ^ 4 - 0.0015102 * axis ^ 3 + 0.3056 * axis ^ 2 - 29.686 * axis + 1603.8
        ElseIf fr = "120" And Conc_density = 1900 Then
            theta_tt = 0.9 * (0.0000027279 * axis ^ 4 - 0.0015102 * axis ^ 3 + 0.3056 * axis ^ 2 - 29.686 * axis + 1603.8)
        Else
            theta_tt = 0.0#
        End If

        ' Barstrength takes the temperature ByRef and clamps it in place, so after this call
        ' theta_tt is at least 100.01. barpystrength receives the interpolated factor.
        Barstrength(barpystrength, theta_tt)                           'obtain bar strength reduction factor

        barforce_sag = (dia_sag ^ 2) * 3.1415926 / 4 * barpy * barpystrength 'total rebar force
        effAxis_sag = barforce_sag / barpy / fc     'effective bar area (mm^2) at bottom
        x = slabdepth - axis - 0.5 * effAxis_sag
        mfisag = barforce_sag * x * 0.000001 / (Deck.st / 1000)    'Fire sagging allowable moment (kNm/m)
        ' Mesh force over one deck pitch: mesh_area per metre is scaled by Deck.st/1000 to the
        ' pitch, multiplied by meshpy and divided by 1000. The loop below compares ConcForce_hog
        ' directly against this value.
        ReinfmntArea_mesh = mesh_area * Deck.st / 1000 * meshpy / 1000     'mesh reinforcement force

        ' Hogging lever base: slab depth, less the top cover, less half the diameter of a circle
        ' whose area is mesh_area/5.
        axis_hog = slabdepth - cover - Math.Sqrt(mesh_area / 5 * 4 / 3.1415926) / 2
        effDepth_hog = 0     'z that gives ConcForce_hog > meshforce_hog
        Z_t_hog = 0.1
        ' Steps the compression zone depth effDepth_hog up from 0 in 0.1 mm increments. It stops
        ' when the fitted concrete force reaches the mesh force or the depth passes a quarter of
        ' axis_hog; axis_hog = 100 allows about 250 passes. lev_arm_hog holds the force times its
        ' lever arm, so it is a moment, not a distance.
        Do
            If fr = "60" And Conc_density = 2400 Then
                ConcForce_hog = fc * (8.624E-09 * effDepth_hog ^ 4 - 4.758E-06 * effDepth_hog ^ 3 + 0.001182 * effDepth_hog ^ 2 - 0.02815 * effDepth_hog + 0.2958)
                lev_arm_hog = ConcForce_hog * (axis_hog - (6.29E-08 * effDepth_hog ^ 4 - 2.668E-05 * effDepth_hog ^ 3 + 0.003229 * effDepth_hog ^ 2 + 0.5485 * effDepth_hog))
            ElseIf fr = "60" And Conc_density = 1900 Then
                ConcForce_hog = fc * (1.327E-08 * effDepth_hog ^ 4 - 6.865E-06 * effDepth_hog ^ 3 + 0.001483 * effDepth_hog ^ 2 - 0.01184 * effDepth_hog + 0.3354)
                lev_arm_hog = ConcForce_hog * (axis_hog - (7.367E-08 * effDepth_hog ^ 4 - 3.049E-05 * effDepth_hog ^ 3 + 0.003825 * effDepth_hog ^ 2 + 0.4675 * effDepth_hog))
            ElseIf fr = "90" And Conc_density = 2400 Then
                ConcForce_hog = fc * (3.71E-09 * effDepth_hog ^ 4 - 1.849E-06 * effDepth_hog ^ 3 + 0.0006219 * effDepth_hog ^ 2 - 0.01335 * effDepth_hog + 0.1445)
                lev_arm_hog = ConcForce_hog * (axis_hog - (5.32E-08 * effDepth_hog ^ 4 - 2.29E-05 * effDepth_hog ^ 3 + 0.002973 * effDepth_hog ^ 2 + 0.5523 * effDepth_hog))
            ElseIf fr = "90" And Conc_density = 1900 Then
                ConcForce_hog = fc * (6.77E-09 * effDepth_hog ^ 4 - 3.487E-06 * effDepth_hog ^ 3 + 0.000916 * effDepth_hog ^ 2 + 0.00449 * effDepth_hog + 0.1034)
                lev_arm_hog = ConcForce_hog * (axis_hog - (4.184E-08 * effDepth_hog ^ 4 - 1.842E-05 * effDepth_hog ^ 3 + 0.00255 * effDepth_hog ^ 2 + 0.5031 * effDepth_hog))
            ElseIf fr = "120" And Conc_density = 2400 Then
                ConcForce_hog = fc * (2.836E-09 * effDepth_hog ^ 4 - 8.951E-07 * effDepth_hog ^ 3 + 0.0003383 * effDepth_hog ^ 2 - 0.004006 * effDepth_hog + 0.03604)
                lev_arm_hog = ConcForce_hog * (axis_hog - (3.926E-08 * effDepth_hog ^ 4 - 1.651E-05 * effDepth_hog ^ 3 + 0.002274 * effDepth_hog ^ 2 + 0.5666 * effDepth_hog))
            ElseIf fr = "120" And Conc_density = 1900 Then
                ConcForce_hog = fc * (6.855E-09 * effDepth_hog ^ 4 - 3.059E-06 * effDepth_hog ^ 3 + 0.0007451 * effDepth_hog ^ 2 + 0.007507 * effDepth_hog + 0.0379)
                lev_arm_hog = ConcForce_hog * (axis_hog - (3.831E-08 * effDepth_hog ^ 4 - 1.603E-05 * effDepth_hog ^ 3 + 0.002176 * effDepth_hog ^ 2 + 0.5158 * effDepth_hog))
            Else
                ' For ratings without a fit the force stays 0, so only the depth cap ends the
                ' loop. lev_arm_hog keeps its initial 0, which gives mfihog = 0.
                ConcForce_hog = 0.0#
            End If
            If ConcForce_hog >= ReinfmntArea_mesh Or effDepth_hog > 0.25 * axis_hog Then
                Exit Do
            End If
            effDepth_hog = effDepth_hog + Z_t_hog
        Loop

        ' Divides by Deck.st/1000 to convert the per-pitch moment to a per-metre value, then by
        ' 1000 for the output unit.
        mfihog = lev_arm_hog / (Deck.st / 1000) / 1000
        ' theta_bar is the larger root of 16t^2 - 16St + mfihog^2 = 0, where S = mfisag +
        ' mfihog/2. A negative discriminant makes Math.Sqrt return NaN.
        theta_bar = (16 * (mfisag + mfihog / 2) + Math.Sqrt(256 * (mfisag + mfihog / 2) ^ 2 - 64 * mfihog ^ 2)) / 32
    End Sub

    ''' <summary>
    ''' Same structure as Fire225 for the trapezoidal slab details. It has its own bar temperature
    ''' fits, each reduced by 40 before the 0.9 lightweight factor, and its own hogging force and
    ''' lever fits, some of third order. The depth search, the unit conversions and the zero results
    ''' for unsupported ratings match Fire225.
    ''' </summary>
    Sub Fire210(ByRef fc As Single, ByRef slabdepth As Single, ByRef barpy As Single, ByRef meshpy As Single, ByRef conc_type As Single, ByRef fr As Single, ByRef mesh_area As Single, ByRef dia_sag As Single, ByRef axis As Single, ByRef cover As Single, ByRef mfisag As Single, ByRef mfihog As Single)
        'This Subroutine applies to trapezoidal slab details (see LORVARA P300, table 4.3) only
        'INPUT
        'fc:    Concrete cube strength (MPa)
        'barpy: Bottom reinforcing bar's yield strength (MPa)
        'meshpy:    Top reinforcing mesh's yield strength (MPa)
        'slabdepth:    Total slab depth (mm)
        'dia_sag:      Bottom reinforcing bar diameter (mm)
        'conc_type:    Concrete type: normal weight (0) or lightweight (1)
        'fr:   Fire rating: 0, 30, 60, 90, 120 mins
        'cover:    Top concrete cover (mm)
        'axis: Bottom reinforcing distance from centoid of reinforcing to bottom concrete face (mm)
        'mesh_area: Area of top mesh reinforcement per meter (mm2)
        'OUTPUT
        'mfisag:   Fire sagging allowable moment (kNm/m)
        'mfihog:   Fire hogging allowable moment (kNm/m)

        Dim theta_tt As Single
        Dim theta_bar As Single
        Dim axis_hog As Single = 0.0#
        Dim barpystrength As Single
        Dim Conc_density As Single
        Dim barforce_sag As Single
        Dim ConcForce_hog As Single
        Dim effAxis_sag As Single
        Dim effDepth_hog As Single
        Dim x As Single
        Dim Z_t_hog As Single
        Dim lev_arm_hog As Single
        Dim ReinfmntArea_mesh As Single

        mfisag = 0                             'initialize
        mfihog = 0                             'initialize

        If conc_type = 0 Then                           'concrete density as per N1090
            Conc_density = 2400
        Else
            Conc_density = 1900
        End If
        If fr = "60" And Conc_density = 2400 Then
            ' The 40 is subtracted inside the bracket, so for lightweight concrete the 0.9 factor
            ' applies to the already reduced value. A fitted 600 becomes 560 for 2400 and 504 for
            ' 1900.
            theta_tt = 0.0000025131 * axis ^ 4 - 0.0011003 * axis ^ 3 + 0.1875 * axis ^ 2 - 17.646 * axis + 987.89 - 40  'top concrete temperature when fr=60 min and bar position is as given
        ElseIf fr = "60" And Conc_density = 1900 Then
            theta_tt = 0.9 * (0.0000025131 * axis ^ 4 - 0.0011003 * axis ^ 3 + 0.1875 * axis ^ 2 - 17.646 * axis + 987.89 - 40)
        ElseIf fr = "90" And Conc_density = 2400 Then
            theta_tt = 8.7994E-08 * axis ^ 4 - 0.0001572 * axis ^ 3 + 0.051993 * axis ^ 2 - 9.4782 * axis + 1036.8 - 40
        ElseIf fr = "90" And Conc_density = 1900 Then
            theta_tt = 0.9 * (8.7994E-08 * axis ^ 4 - 0.0001572 * axis ^ 3 + 0.051993 * axis ^ 2 - 9.4782 * axis + 1036.8 - 40)
        ElseIf fr = "120" And Conc_density = 2400 Then
            theta_tt = -8.0937E-07 * axis ^ 4 + 0.00021217 * axis ^ 3 - 0.0084447 * axis ^ 2 - 4.9294 * axis + 1059.2 - 40
        ElseIf fr = "120" And Conc_density = 1900 Then
            theta_tt = 0.9 * (-8.0937E-07 * axis ^ 4 + 0.00021217 * axis ^ 3 - 0.0084447 * axis ^ 2 - 4.9294 * axis + 1059.2 - 40)
        Else
            theta_tt = 0.0#
        End If

        Barstrength(barpystrength, theta_tt)                           'obtain bar strength reduction factor

        barforce_sag = (dia_sag ^ 2) * 3.1415926 / 4 * barpy * barpystrength 'total rebar force
        effAxis_sag = barforce_sag / barpy / fc     'effective bar area (mm^2) at bottom
        x = slabdepth - axis - 0.5 * effAxis_sag
        mfisag = barforce_sag * x * 0.000001 / (Deck.st / 1000)    'Fire sagging allowable moment (kNm/m)
        ReinfmntArea_mesh = mesh_area * Deck.st / 1000 * meshpy / 1000     'mesh reinforcement force
        axis_hog = slabdepth - cover - Math.Sqrt(mesh_area / 5 * 4 / 3.1415926) / 2      'obtain distance from top c face concrete (saddle level) to top of mesh (mm)

        effDepth_hog = 0      'z that gives ConcForce_hog > meshforce_hog
        Z_t_hog = 0.1
        theta_bar = 0
        ConcForce_hog = 0
        Do
            If fr = "60" And Conc_density = 2400 Then
                ConcForce_hog = fc * (-5.823E-07 * effDepth_hog ^ 3 + 0.0005497 * effDepth_hog ^ 2 - 0.001646 * effDepth_hog + 0.04766)
                lev_arm_hog = ConcForce_hog * (axis_hog - (-4.253E-06 * effDepth_hog ^ 3 + 0.001059 * effDepth_hog ^ 2 + 0.5932 * effDepth_hog))
            ElseIf fr = "60" And Conc_density = 1900 Then
                ConcForce_hog = fc * (-4.712E-07 * effDepth_hog ^ 3 + 0.0005053 * effDepth_hog ^ 2 + 0.003784 * effDepth_hog + 0.04485)
                lev_arm_hog = ConcForce_hog * (axis_hog - (-4.939E-06 * effDepth_hog ^ 3 + 0.001357 * effDepth_hog ^ 2 + 0.5551 * effDepth_hog))
            ElseIf fr = "90" And Conc_density = 2400 Then
                ConcForce_hog = fc * (-6.339E-09 * effDepth_hog ^ 4 + 2.45E-06 * effDepth_hog ^ 3 + 7.523E-05 * effDepth_hog ^ 2 + 0.002827 * effDepth_hog - 0.001642)
                lev_arm_hog = ConcForce_hog * (axis_hog - (9.901E-08 * effDepth_hog ^ 4 - 4.148E-05 * effDepth_hog ^ 3 + 0.005151 * effDepth_hog ^ 2 + 0.4875 * effDepth_hog))
            ElseIf fr = "90" And Conc_density = 1900 Then
                ConcForce_hog = fc * (-5.682E-09 * effDepth_hog ^ 4 + 2.202E-06 * effDepth_hog ^ 3 + 8.795E-05 * effDepth_hog ^ 2 + 0.006886 * effDepth_hog - 0.02011)
                lev_arm_hog = ConcForce_hog * (axis_hog - (5.15E-08 * effDepth_hog ^ 4 - 2.426E-05 * effDepth_hog ^ 3 + 0.003499 * effDepth_hog ^ 2 + 0.5051 * effDepth_hog))
            ElseIf fr = "120" And Conc_density = 2400 Then
                ConcForce_hog = fc * (-4.582E-09 * effDepth_hog ^ 4 + 2.32E-06 * effDepth_hog ^ 3 - 6.157E-05 * effDepth_hog ^ 2 + 0.004439 * effDepth_hog - 0.01371)
                lev_arm_hog = ConcForce_hog * (axis_hog - (-1.075E-05 * effDepth_hog ^ 3 + 0.003078 * effDepth_hog ^ 2 + 0.5038 * effDepth_hog))
            ElseIf fr = "120" And Conc_density = 1900 Then
                ConcForce_hog = fc * (-2.906E-09 * effDepth_hog ^ 4 + 1.569E-06 * effDepth_hog ^ 3 + 3.204E-05 * effDepth_hog ^ 2 + 0.004296 * effDepth_hog - 0.002302)
                lev_arm_hog = ConcForce_hog * (axis_hog - (-8.328E-06 * effDepth_hog ^ 3 + 0.002472 * effDepth_hog ^ 2 + 0.5113 * effDepth_hog))
            Else
                ConcForce_hog = 0
            End If
            If ConcForce_hog >= ReinfmntArea_mesh Or effDepth_hog > 0.25 * axis_hog Then
                Exit Do
            End If
            effDepth_hog = effDepth_hog + Z_t_hog
        Loop
        mfihog = lev_arm_hog / (Deck.st / 1000) / 1000
        theta_bar = (16 * (mfisag + mfihog / 2) + Math.Sqrt(256 * (mfisag + mfihog / 2) ^ 2 - 64 * mfihog ^ 2)) / 32
    End Sub

    ''' <summary>
    ''' Bar temperature for the Euro routines, returned through the ByRef theta_bar: detA uses the
    ''' EE (Slab.type 0) or FF fits, and every other detail uses the CC or DD fits. x is the bar
    ''' distance and fr the fire period. A period other than 30, 60, 90 or 120 trips the assert in a
    ''' debug build and returns 0 otherwise.
    ''' </summary>
    Sub EuroFireBarTemp(ByVal det As en_deck_detail, ByVal sigma As Double, ByVal x As Double, ByVal fr As Integer, ByRef theta_bar As Double)
        'This Sub applies to special slab details (see LORVARA P354) only

        If det = en_deck_detail.detA Then
            If Slab.type = 0 Then
                theta_bar = theta_bar_EE(fr, x, sigma)
            Else
                theta_bar = theta_bar_FF(fr, x, sigma)
            End If
        Else
            If Slab.type = 0 Then
                theta_bar = theta_bar_CC(fr, x, sigma)
            Else
                theta_bar = theta_bar_DD(fr, x, sigma)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Vertex-clamped quadratic like theta_bar_225_AA. It is written as b*sigma^p/2/a, which is the
    ''' x at the minimum of a*x^2 - b*sigma^p*x + c, and it works in Double throughout.
    ''' </summary>
    Private Function theta_bar_CC(ByVal fr As Integer, ByVal x As Double, ByVal sigma As Double) As Double
        Dim tr1 As Double = Double.NaN
        Dim tCr As Double

        Select Case fr
            Case 30
                ' Example: sigma = 1 gives tr1 = 8.9/2/0.055, about 80.9. Any larger x is cut to
                ' 80.9, and tCr = 0.055*80.9^2 - 8.9*80.9 + 450, about 90.
                tr1 = 8.9 * (sigma) ^ (-0.045) / 2 / 0.055
                If tr1 <= x Then x = tr1
                tCr = 0.055 * (x) ^ 2 - 8.9 * sigma ^ (-0.045) * x + 450

            Case 60
                tr1 = 11.2 * (sigma) ^ (-0.05) / 2 / 0.048
                If tr1 <= x Then x = tr1
                tCr = 0.048 * (x) ^ 2 - 11.2 * sigma ^ (-0.05) * x + 760

            Case 90
                tr1 = 10.6 * (sigma) ^ (-0.03) / 2 / 0.036
                If tr1 <= x Then x = tr1
                tCr = 0.036 * (x) ^ 2 - 10.6 * sigma ^ (-0.03) * x + 890

            Case 120
                tr1 = 10.3 * (sigma) ^ (-0.15) / 2 / 0.03
                If tr1 <= x Then x = tr1
                tCr = 0.03 * (x) ^ 2 - 10.3 * sigma ^ (-0.15) * x + 985
            ' An unsupported period stops a debug build. In a release build Debug.Assert does
            ' nothing, and tCr stays at its default 0.
            Case Else
                Debug.Assert(False)
        End Select

        theta_bar_CC = tCr
    End Function

    ''' <summary>
    ''' Vertex-clamped quadratic bar fits for details other than detA when Slab.type is not 0.
    ''' </summary>
    Private Function theta_bar_DD(ByVal fr As Integer, ByVal x As Double, ByVal sigma As Double) As Double
        Dim tr1 As Double = Double.NaN
        Dim tCr As Double

        Select Case fr
            Case 30
                tr1 = 13.24 * (sigma) ^ (-0.05) / 2 / 0.07
                If tr1 <= x Then x = tr1
                tCr = 0.07 * (x) ^ 2 - 13.24 * sigma ^ (-0.05) * x + 680

            Case 60
                tr1 = 10.9 * (sigma) ^ (-0.05) / 2 / 0.045
                If tr1 <= x Then x = tr1
                tCr = 0.045 * (x) ^ 2 - 10.9 * sigma ^ (-0.05) * x + 750

            Case 90
                tr1 = 10.2 * (sigma) ^ (-0.03) / 2 / 0.033
                If tr1 <= x Then x = tr1
                tCr = 0.033 * (x) ^ 2 - 10.2 * sigma ^ (-0.03) * x + 870

            Case 120
                tr1 = 10 * (sigma) ^ (-0.15) / 2 / 0.028
                If tr1 <= x Then x = tr1
                tCr = 0.028 * (x) ^ 2 - 10 * sigma ^ (-0.15) * x + 970
            Case Else
                Debug.Assert(False)
        End Select

        theta_bar_DD = tCr
    End Function

    ''' <summary>
    ''' Bar fits for detA with Slab.type 0; same vertex clamp and default-0 behaviour as
    ''' theta_bar_CC.
    ''' </summary>
    Private Function theta_bar_EE(ByVal fr As Integer, ByVal x As Double, ByVal sigma As Double) As Double
        Dim tr1 As Double = Double.NaN
        Dim tCr As Double

        Select Case fr
            Case 30
                tr1 = 7.5 * (sigma) ^ (-0.05) / 2 / 0.042
                If tr1 <= x Then x = tr1
                tCr = 0.042 * (x) ^ 2 - 7.5 * sigma ^ (-0.05) * x + 400

            Case 60
                tr1 = 11 * (sigma) ^ (-0.05) / 2 / 0.049
                If tr1 <= x Then x = tr1
                tCr = 0.049 * (x) ^ 2 - 11 * sigma ^ (-0.05) * x + 695

            Case 90
                tr1 = 11.1 * (sigma) ^ (-0.03) / 2 / 0.04
                If tr1 <= x Then x = tr1
                tCr = 0.04 * (x) ^ 2 - 11.1 * sigma ^ (-0.03) * x + 855

            Case 120
                tr1 = 11.5 * (sigma) ^ (-0.01) / 2 / 0.039
                If tr1 <= x Then x = tr1
                tCr = 0.039 * (x) ^ 2 - 11.5 * sigma ^ (-0.01) * x + 970
            Case Else
                Debug.Assert(False)
        End Select

        theta_bar_EE = tCr
    End Function

    ''' <summary>
    ''' Bar fits for detA when Slab.type is not 0; same vertex clamp and default-0 behaviour as the
    ''' other bar fits.
    ''' </summary>
    Private Function theta_bar_FF(ByVal fr As Integer, ByVal x As Double, ByVal sigma As Double) As Double
        Dim tr1 As Double = Double.NaN
        Dim tCr As Double

        Select Case fr
            Case 30
                tr1 = 9.3 * (sigma) ^ (-0.05) / 2 / 0.052
                If tr1 <= x Then x = tr1
                tCr = 0.052 * x ^ 2 - 9.3 * sigma ^ (-0.05) * x + 470

            Case 60
                tr1 = 11.5 * (sigma) ^ (-0.05) / 2 / 0.049
                If tr1 <= x Then x = tr1
                tCr = 0.049 * x ^ 2 - 11.5 * sigma ^ (-0.05) * x + 745

            Case 90
                tr1 = 11.2 * (sigma) ^ (-0.03) / 2 / 0.038
                If tr1 <= x Then x = tr1
                tCr = 0.038 * x ^ 2 - 11.2 * sigma ^ (-0.03) * x + 895

            Case 120
                tr1 = 11.3 * (sigma) ^ (-0.01) / 2 / 0.036
                If tr1 <= x Then x = tr1
                tCr = 0.036 * x ^ 2 - 11.3 * sigma ^ (-0.01) * x + 995
            Case Else
                Debug.Assert(False)
        End Select

        theta_bar_FF = tCr
    End Function

    ''' <summary>
    ''' Returns two temperatures at distance x from the exposed face, both ByRef: theta_rib and
    ''' theta_cover. detA picks the C or D fits by Slab.type. Any other detail uses the A fits,
    ''' whose cover fit checks Slab.type itself. Callers combine the pair by width (rib value over
    ''' top, cover value over ttx, divided by trug) to get a section temperature at that level.
    ''' </summary>
    Sub EuroFireTemp(ByVal det As en_deck_detail, ByVal beta As Double, ByVal tau As Double, ByVal sigma As Double, ByVal deckht As Double, ByVal x As Double, ByVal fr As Integer, ByRef theta_rib As Double, ByRef theta_cover As Double)

        If det = en_deck_detail.detA Then
            If Slab.type = 0 Then
                theta_rib = theta_rib_C(fr, x, deckht, beta, tau, sigma)
                theta_cover = theta_cover_C(fr, x, deckht, beta, tau, sigma)
            Else
                theta_rib = theta_rib_D(fr, x, deckht, beta, tau, sigma)
                theta_cover = theta_cover_D(fr, x, deckht, beta, tau, sigma)
            End If
        Else
            theta_rib = theta_rib_A(fr, x, beta, tau, sigma)
            theta_cover = theta_cover_A(fr, x, deckht, beta, tau, sigma)
        End If
    End Sub

    ''' <summary>
    ''' Cover temperature above the deck height: a quadratic in the distance above deckht, with
    ''' sigma raised to powers that scale both the squared and linear terms. Below the deck height
    ''' the function returns 0.
    ''' </summary>
    Private Function theta_cover_C(ByVal fr As Integer, ByVal x As Double, ByVal deckht As Double, ByVal beta As Double, ByVal tau As Double, ByVal sigma As Double) As Double
        Dim tCr As Double = 0.0#

        If x >= deckht Then
            Select Case fr
                Case 30
                    tCr = 0.07 * sigma ^ 2.5 * (x - deckht) ^ 2 - 2.6 * sigma ^ 1.4 * (x - deckht) + 270
                Case 60
                    tCr = 0.014 * sigma ^ 2.8 * (x - deckht) ^ 2 - 5.2 * sigma ^ 1.28 * (x - deckht) + 500
                Case 90
                    tCr = 0.016 * sigma ^ 2.8 * (x - deckht) ^ 2 - 6.5 * sigma ^ 1.28 * (x - deckht) + 700
                Case 120
                    tCr = 0.016 * sigma ^ 2.8 * (x - deckht) ^ 2 - 7 * sigma ^ 1.28 * (x - deckht) + 800
                Case Else
                    Debug.Assert(False)
            End Select
        Else
            tCr = 0.0#
        End If

        theta_cover_C = tCr
    End Function
    ''' <summary>
    ''' Rib temperature. Below the deck height it is a quadratic in x alone. Above it, it is a
    ''' quadratic in x - deckht whose constant is the lower fit evaluated at deckht, so the curve is
    ''' continuous at x = deckht. Example: fr = 60 and deckht = 60 give 0.04*3600 - 600 + 910 = 454
    ''' from the lower fit, which is also the upper fit's value at x = 60.
    ''' </summary>
    Private Function theta_rib_C(ByVal fr As Integer, ByVal x As Double, ByVal deckht As Double, ByVal beta As Double, ByVal tau As Double, ByVal sigma As Double) As Double
        Dim tCr As Double = 0.0#

        If x <= deckht Then

            Select Case fr
                Case 30
                    tCr = 0.047 * x ^ 2 - 12.3 * x + 760
                Case 60
                    tCr = 0.04 * x ^ 2 - 10 * x + 910
                Case 90
                    tCr = 0.04 * x ^ 2 - 9.5 * x + 1030
                Case 120
                    tCr = 0.04 * x ^ 2 - 9 * x + 1070
                Case Else
                    Debug.Assert(False)
            End Select
        Else
            Select Case fr
                Case 30
                    tCr = 0.01 * (x - deckht) ^ 2 - 3 * sigma ^ 0.4 * (x - deckht) + (0.047 * deckht ^ 2 - 12.3 * deckht + 760)
                Case 60
                    tCr = 0.016 * sigma ^ 2.4 * (x - deckht) ^ 2 - 5.5 * sigma ^ 1.1 * (x - deckht) + (0.04 * deckht ^ 2 - 10 * deckht + 910)
                Case 90
                    tCr = 0.016 * sigma ^ 2.4 * (x - deckht) ^ 2 - 6.3 * sigma ^ 1.1 * (x - deckht) + (0.04 * deckht ^ 2 - 9.5 * deckht + 1030)
                Case 120
                    tCr = 0.016 * sigma ^ 2.4 * (x - deckht) ^ 2 - 6.6 * sigma ^ 1.1 * (x - deckht) + (0.04 * deckht ^ 2 - 9 * deckht + 1070)
                Case Else
                    Debug.Assert(False)
            End Select
        End If

        theta_rib_C = tCr
    End Function

    ''' <summary>
    ''' Cover fits for the D family: zero below deckht and a sigma-scaled quadratic above it, as in
    ''' theta_cover_C.
    ''' </summary>
    Private Function theta_cover_D(ByVal fr As Integer, ByVal x As Double, ByVal deckht As Double, ByVal beta As Double, ByVal tau As Double, ByVal sigma As Double) As Double
        Dim tCr As Double = 0.0#

        If x >= deckht Then
            Select Case fr
                Case 30
                    tCr = 0.012 * sigma ^ 3 * (x - deckht) ^ 2 - 4.2 * sigma ^ 1.5 * (x - deckht) + 380
                Case 60
                    tCr = 0.02 * sigma ^ 3 * (x - deckht) ^ 2 - 7.2 * sigma ^ 1.5 * (x - deckht) + 670
                Case 90
                    tCr = 0.02 * sigma ^ 3 * (x - deckht) ^ 2 - 7.7 * sigma ^ 1.5 * (x - deckht) + 820
                Case 120
                    tCr = 0.02 * sigma ^ 2.7 * (x - deckht) ^ 2 - 8.4 * sigma ^ 1.3 * (x - deckht) + 900
                Case Else
                    Debug.Assert(False)
            End Select
        Else
            tCr = 0.0#
        End If

        theta_cover_D = tCr
    End Function

    ''' <summary>
    ''' Rib fits for the D family, continuous at deckht in the same way as theta_rib_C. The upper
    ''' branch adds a sigma-scaled quadratic in x - deckht to the lower fit evaluated at deckht.
    ''' </summary>
    Private Function theta_rib_D(ByVal fr As Integer, ByVal x As Double, ByVal deckht As Double, ByVal beta As Double, ByVal tau As Double, ByVal sigma As Double) As Double
        Dim tCr As Double = 0.0#

        If x <= deckht Then
            Select Case fr
                Case 30
                    tCr = 0.047 * x ^ 2 - 12.9 * x + 810
                Case 60
                    tCr = 0.04 * x ^ 2 - 10 * x + 950
                Case 90
                    tCr = 0.04 * x ^ 2 - 9.3 * x + 1050
                Case 120
                    tCr = 0.04 * x ^ 2 - 7.8 * x + 1090
                Case Else
                    Debug.Assert(False)
            End Select
        Else
            Select Case fr
                Case 30
                    tCr = 0.012 * sigma ^ 3 * (x - deckht) ^ 2 - 3.2 * sigma ^ 1.3 * (x - deckht) + (0.047 * deckht ^ 2 - 12.9 * deckht + 810)
                Case 60
                    tCr = 0.02 * sigma ^ 2.5 * (x - deckht) ^ 2 - 6.5 * sigma ^ 1.2 * (x - deckht) + (0.04 * deckht ^ 2 - 10 * deckht + 950)
                Case 90
                    tCr = 0.02 * sigma ^ 2.5 * (x - deckht) ^ 2 - 7.2 * sigma ^ 1.2 * (x - deckht) + (0.04 * deckht ^ 2 - 9.3 * deckht + 1050)
                Case 120
                    tCr = 0.02 * sigma ^ 2.5 * (x - deckht) ^ 2 - 7.8 * sigma ^ 1.2 * (x - deckht) + (0.04 * deckht ^ 2 - 7.8 * deckht + 1090)
                Case Else
                    Debug.Assert(False)
            End Select
        End If

        theta_rib_D = tCr
    End Function
    ''' <summary>
    ''' Cover fits for the A family. The result is zero below deckht. Above it the quadratic also
    ''' depends on beta, and Slab.type selects one of two coefficient sets. Only the 30-minute case
    ''' divides its constant by beta^0.6.
    ''' </summary>
    Private Function theta_cover_A(ByVal fr As Integer, ByVal x As Double, ByVal deckht As Double, ByVal beta As Double, ByVal tau As Double, ByVal sigma As Double) As Double
        Dim tCr As Double = 0.0#

        If x >= deckht Then
            If Slab.type = 0 Then
                Select Case fr
                    Case 30
                        tCr = 0.015 * (x - deckht) ^ 2 - 5.3 * sigma ^ 0.3 / beta ^ 0.05 * (x - deckht) + 500 / beta ^ 0.6
                    Case 60
                        tCr = 0.021 * (x - deckht) ^ 2 - 7.6 * sigma ^ 0.7 / beta ^ 0.05 * (x - deckht) + 735
                    Case 90
                        tCr = 0.021 * (x - deckht) ^ 2 - 8 * sigma ^ 0.7 / beta ^ 0.05 * (x - deckht) + 845
                    Case 120
                        tCr = 0.021 * (x - deckht) ^ 2 - 8.7 * sigma ^ 0.7 / beta ^ 0.05 * (x - deckht) + 955
                    Case Else
                        Debug.Assert(False)
                End Select
            Else
                Select Case fr
                    Case 30
                        tCr = 0.019 * (x - deckht) ^ 2 - 7.1 * sigma ^ 0.3 / beta ^ 0.05 * (x - deckht) + 700 / beta ^ 0.6
                    Case 60
                        tCr = 0.021 * (x - deckht) ^ 2 - 7.9 * sigma ^ 0.9 / beta ^ 0.05 * (x - deckht) + 780
                    Case 90
                        tCr = 0.021 * (x - deckht) ^ 2 - 8.3 * sigma ^ 0.9 / beta ^ 0.05 * (x - deckht) + 895
                    Case 120
                        tCr = 0.021 * (x - deckht) ^ 2 - 8.8 * sigma ^ 0.9 / beta ^ 0.05 * (x - deckht) + 985
                    Case Else
                        Debug.Assert(False)
                End Select
            End If
        End If

        theta_cover_A = tCr
    End Function
    ''' <summary>
    ''' Rib fits for the A family. Unlike the C and D fits, the break point is the fixed distance 80
    ''' rather than deckht. Below it the linear term is scaled by tau and a power of beta.
    ''' </summary>
    Function theta_rib_A(ByVal fr As Integer, ByVal x As Double, ByVal beta As Double, ByVal tau As Double, ByVal sigma As Double) As Double
        Dim tCr As Double = 0.0#

        ' The constant of each upper branch equals the lower fit at x = 80 (0.047*80^2 = 300.8 and
        ' 0.04*80^2 = 256), so the two branches meet at 80. Above 80 the linear term scales with
        ' sigma/beta^3.
        If x >= 80 Then
            Select Case fr
                Case 30
                    tCr = 0.005 * (x - 80) ^ 2 - 1.3 * sigma / beta ^ 3 * (x - 80) + (300.8 - 11.6 * tau * beta ^ 1.24 * 80 + 760)
                Case 60
                    tCr = 0.005 * (x - 80) ^ 2 - 2 * sigma / beta ^ 3 * (x - 80) + (256 - 11.4 * tau * beta ^ 1.73 * 80 + 910)
                Case 90
                    tCr = 0.005 * (x - 80) ^ 2 - 2.5 * sigma / beta ^ 3 * (x - 80) + (256 - 11.3 * tau * beta ^ 1.73 * 80 + 1030)
                Case 120
                    tCr = 0.005 * (x - 80) ^ 2 - 2.6 * sigma / beta ^ 3 * (x - 80) + (256 - 11.2 * tau * beta ^ 1.73 * 80 + 1070)
                Case Else
                    Debug.Assert(False)
            End Select
        Else
            Select Case fr
                Case 30
                    tCr = 0.047 * x ^ 2 - 11.6 * tau * beta ^ 1.24 * x + 760
                Case 60
                    tCr = 0.04 * x ^ 2 - 11.4 * tau * beta ^ 1.73 * x + 910
                Case 90
                    tCr = 0.04 * x ^ 2 - 11.3 * tau * beta ^ 1.73 * x + 1030
                Case 120
                    tCr = 0.04 * x ^ 2 - 11.2 * tau * beta ^ 1.73 * x + 1070
                Case Else
                    Debug.Assert(False)
            End Select
        End If

        theta_rib_A = tCr
    End Function

    ''' <summary>
    ''' Reduction factor for the deck steel. Table entry k holds the factor at k*100 degrees, and
    ''' the result is a straight-line interpolation between the two entries around the temperature.
    ''' Temperatures below 100 use the 100 entry.
    ''' </summary>
    Private Function EuroProfileStrength(ByVal temperature As Double) As Double
        Dim fac As Double
        Dim effStrength(13) As Double
        Dim i As Integer

        ''FROM EUROCODE 4 PART 1.2, pg.87, Table 3.5
        Dim t As Double
        t = temperature
        i = Int32.MinValue     'counter

        '************************
        effStrength(1) = 1
        effStrength(2) = 1
        effStrength(3) = 1
        effStrength(4) = 0.87
        effStrength(5) = 0.59
        effStrength(6) = 0.39
        effStrength(7) = 0.12
        effStrength(8) = 0.09
        effStrength(9) = 0.06
        effStrength(10) = 0.04
        effStrength(11) = 0.02
        effStrength(12) = 0
        '************************

        If t < 100.01 Then t = 100.01
        ' Inputs below 100.01 and above 1200 are pulled in so that i = Int(t/100) stays between 1
        ' and 11 and i + 1 points at a filled entry.
        If t > 1200 Then t = 1199
        i = Int(t / 100)
        ' Example: t = 450 gives i = 4 and fac = 0.87 + (0.59 - 0.87)*50/100 = 0.73.
        fac = effStrength(i) + ((effStrength(i + 1) - effStrength(i)) * (t - (i * 100))) / 100
        Return fac
    End Function

    ''' <summary>
    ''' Same interpolation as EuroProfileStrength, using the reinforcement table, which keeps the
    ''' full factor 1 up to 300 degrees. Example: t = 450 gives 0.94 + (0.67 - 0.94)*0.5 = 0.805.
    ''' </summary>
    Private Function EuroBarStrength(ByVal temperature As Double) As Double

        Dim fac As Double
        Dim effStrength(12) As Double
        Dim i As Integer

        ''FROM EUROCODE 4 PART 1.2, pg.87, Table 3.4
        Dim t As Double
        t = temperature

        i = Int32.MinValue     'counter

        '************************
        effStrength(1) = 1.0#
        effStrength(2) = 1.0#
        effStrength(3) = 1.0#
        effStrength(4) = 0.94
        effStrength(5) = 0.67
        effStrength(6) = 0.4
        effStrength(7) = 0.12
        effStrength(8) = 0.11
        effStrength(9) = 0.08
        effStrength(10) = 0.05
        effStrength(11) = 0.03
        effStrength(12) = 0.0#
        '************************

        If t < 100.01 Then t = 100.01
        If t > 1200 Then t = 1199

        i = Int(t / 100)
        fac = effStrength(i) + ((effStrength(i + 1) - effStrength(i)) * (t - (i * 100))) / 100
        EuroBarStrength = fac
    End Function

    ''' <summary>
    ''' Compressive reduction factor for concrete, with two tables chosen by st (the callers pass
    ''' Slab.type). Any st other than 0 or 1 leaves every entry 0, so the result is 0. Clamping and
    ''' interpolation match the other tables. Example: st = 0 and t = 250 give 0.95 + (0.85 -
    ''' 0.95)*0.5 = 0.9.
    ''' </summary>
    Private Function EuroConcStrength(ByVal temperature As Double, ByVal st As Integer) As Double
        Dim fac As Double
        Dim effStrength(13) As Double
        Dim i As Integer

        ''FROM EUROCODE 4 PART 1.2, pg.87, Table 3.3
        Dim t As Double
        t = temperature
        i = Int32.MinValue     'counter

        Select Case st
            Case Is = 0
                '************************
                effStrength(1) = 1.0#
                effStrength(2) = 0.95
                effStrength(3) = 0.85
                effStrength(4) = 0.75
                effStrength(5) = 0.6
                effStrength(6) = 0.45
                effStrength(7) = 0.3
                effStrength(8) = 0.15
                effStrength(9) = 0.08
                effStrength(10) = 0.04
                effStrength(11) = 0.01
                effStrength(12) = 0.0#
                '************************
            Case Is = 1
                '************************
                effStrength(1) = 1.0#
                effStrength(2) = 1.0#
                effStrength(3) = 1.0#
                effStrength(4) = 0.88
                effStrength(5) = 0.76
                effStrength(6) = 0.64
                effStrength(7) = 0.52
                effStrength(8) = 0.4
                effStrength(9) = 0.28
                effStrength(10) = 0.16
                effStrength(11) = 0.04
                effStrength(12) = 0.0#
                '************************
        End Select

        If t < 100.01 Then t = 100.01
        If t > 1200 Then t = 1199
        i = Int(t / 100)
        fac = effStrength(i) + ((effStrength(i + 1) - effStrength(i)) * (t - (i * 100))) / 100
        EuroConcStrength = fac
    End Function
    ''' <summary>
    ''' Tension reduction factor, used by the fibre branches of EuroFireShallow for concrete layers
    ''' on the tension side. There is one table, with the same clamping and interpolation as the
    ''' others. Example: t = 550 gives 0.435 + (0.2 - 0.435)*0.5 = 0.3175.
    ''' </summary>
    Public Function EuroConcTensionStrength(ByVal temperature As Double) As Double
        ''FROM EUROCODE 4 PART 1.2, pg.87, Table 3.3
        Dim fac As Double
        Dim effStrength(13) As Double
        Dim i As Integer = Int32.MinValue
        Dim t As Double = temperature
        '************************
        effStrength(1) = 1.0#
        effStrength(2) = 0.9
        effStrength(3) = 0.8
        effStrength(4) = 0.67
        effStrength(5) = 0.435
        effStrength(6) = 0.2
        effStrength(7) = 0.06
        effStrength(8) = 0.055
        effStrength(9) = 0.04
        effStrength(10) = 0.025
        effStrength(11) = 0.015
        effStrength(12) = 0.0#
        '************************
        If t < 100.01 Then t = 100.01
        If t > 1200 Then t = 1199
        i = Int(t / 100)
        fac = effStrength(i) + ((effStrength(i + 1) - effStrength(i)) * (t - (i * 100))) / 100
        Return fac
    End Function

    ''' <summary>
    ''' Fire sagging and hogging moments per metre for a shallow deck slab, using the fit
    ''' temperatures of EuroFireTemp and EuroFireBarTemp and the Euro strength tables. hog_typ,
    ''' derived from Fire.FireEuroMeth and Slab.continuity, picks the method. Type 4 integrates thin
    ''' concrete layers on both faces until the forces balance, type 3 uses mesh and deck forces
    ''' with a compression block, and all other values use the bottom bar. Hogging is computed for
    ''' types 2, 3 and 4 only and is 0 otherwise. The routine overwrites the ByRef top and writes
    ''' Deck.xcrit when a bar exists.
    ''' </summary>
    Sub EuroFireShallow(ByRef dd As String, ByRef Deckht As Single, ByRef trug As Single, ByRef bot As Single, ByRef ttx As Single, ByRef top As Single, ByRef det As en_deck_detail, ByRef tdeck As Single, ByRef fr As Single, ByRef conc_type As Single, ByRef slabdepth As Single, ByRef mesh_area As Single, ByRef cover As Single, ByRef bardia As Single, ByRef barpos As Single, ByRef barpy As Single, ByRef meshpy As Single, ByRef fc As Single, ByRef deckpy As Single, ByRef prp As String, ByRef mfisag As Single, ByRef mfihog As Single, ByRef xoverd_hog As Single, ByRef xoverd_sag As Single)

        ' hog_typ stays -1 for combinations none of the tests match, such as UK_NCCI_Method on a
        ' single span. Such a case takes the bar-based sagging branch and gets no hogging moment.
        ' The Eurocode_Fibre_Method test comes last, so it wins regardless of continuity.
        Dim hog_typ As Integer = -1
        If Fire.FireEuroMeth = en_FireEuroMeth.Eurocode_Standard_Method And Slab.continuity = en_SlabContinuity.scSingle Then
            hog_typ = 1
        End If
        If Fire.FireEuroMeth = en_FireEuroMeth.Eurocode_Standard_Method And (Slab.continuity = en_SlabContinuity.scEnd Or Slab.continuity = en_SlabContinuity.scInternal) Then
            hog_typ = 2
        End If
        If Fire.FireEuroMeth = en_FireEuroMeth.UK_NCCI_Method And (Slab.continuity = en_SlabContinuity.scEnd Or Slab.continuity = en_SlabContinuity.scInternal) Then
            hog_typ = 3
        End If
        If Fire.FireEuroMeth = en_FireEuroMeth.Eurocode_Fibre_Method Then
            hog_typ = 4
        End If

        ' Mesh force for the fibre method, built from two linear fits in FibreDetails.novoMesh
        ' weighted two thirds to the lower value and one third to the upper. It is assigned only
        ' when hog_typ = 4, and only the type 4 branches read it.
        Dim ReinfmntArea_mesh As Double = FibreDetails.novoMesh
        Dim ReinfmntForce_mesh As Double
        If hog_typ = 4 Then
            Dim meshpy_incr As Double = ReinfmntArea_mesh * 0.0716 + 0.5995
            Dim meshforce_low As Double = 0.45 * meshpy_incr
            Dim meshpy_decr As Double = ReinfmntArea_mesh * 0.0594 + 0.3899
            Dim meshforce_upp As Double = 0.37 * meshpy_decr
            ReinfmntForce_mesh = 2 / 3 * meshforce_low + 1 / 3 * meshforce_upp
        End If

        mfisag = 0                             'initialize
        mfihog = 0                             'initialize
        ' top is a ByRef argument, so the caller's value is replaced by trug - ttx.
        top = trug - ttx
        Dim bott2 As Single
        Dim hip As Single
        bott2 = (top - bot) / 2
        ' hip is the sloping length found from the deck height and half the difference of the top
        ' and bottom widths. For example, Deckht = 60 and bott2 = 20 give sqrt(3600 + 400), about
        ' 63.2.
        hip = Math.Sqrt(Deckht * Deckht + bott2 * bott2)  'mm
        Dim y_Ctop As Single
        ' Height of the deck steel centroid above the bottom. It weights three lengths by where
        ' they sit: the top plate (ttx, at Deckht - tdeck/2), one sloping side (hip, at
        ' mid-height) and the bottom plate (bot, at tdeck/2).
        y_Ctop = (ttx * (Deckht - tdeck / 2) + hip * Deckht / 2 + bot * tdeck / 2) / (ttx + hip + bot)
        Dim top2 As Single
        top2 = (trug - top) / 2
        Dim x1 As Single
        x1 = bot / 2
        Dim Bar_dia_wire As Single = 0.0#

        ' Maps a set of standard mesh areas to a wire diameter by exact comparison, so the area
        ' must equal one of these literals. Literals such as 83.8! are Single, so they match a
        ' Single argument holding the same value, where a Double literal would not.
        If mesh_area = 98 Then
            Bar_dia_wire = 5
        ElseIf mesh_area = 142 Then
            Bar_dia_wire = 6
        ElseIf mesh_area = 193 Then
            Bar_dia_wire = 7
        ElseIf mesh_area = 252 Then
            Bar_dia_wire = 8
        ElseIf mesh_area = 393 Then
            Bar_dia_wire = 10
        ElseIf mesh_area = 83.8! Then
            Bar_dia_wire = 4
        ElseIf mesh_area = 147.2! Then
            Bar_dia_wire = 5.3
        ElseIf mesh_area = 185.6! Then
            Bar_dia_wire = 6
        ElseIf mesh_area = 207.9! Then
            Bar_dia_wire = 6.3
        ElseIf mesh_area = 264.1! Then
            Bar_dia_wire = 7.1
        ElseIf mesh_area = 294.7! Then
            Bar_dia_wire = 7.5
        End If

        Dim axis_mesh As Single
        ' Mesh axis depth below the top: cover plus half the wire diameter for the first list of
        ' areas, or cover plus a fixed offset for the second list. An area in neither list leaves
        ' axis_mesh at its default 0.
        If Bar_dia_wire <> 0 Then                                   'obtain distance from top c face concrete (saddle level) to top of mesh (mm)
            axis_mesh = cover + Bar_dia_wire / 2
        ElseIf mesh_area = 284 Then
            axis_mesh = cover + 9
        ElseIf mesh_area = 386 Then
            axis_mesh = cover + 10.5
        ElseIf mesh_area = 504 Then
            axis_mesh = cover + 12
        ElseIf mesh_area = 786 Then
            axis_mesh = cover + 15
        ElseIf mesh_area = 167.6! Then
            axis_mesh = cover + 6
        ElseIf mesh_area = 294.4! Then
            axis_mesh = cover + 7.95
        ElseIf mesh_area = 371.2! Then
            axis_mesh = cover + 9
        ElseIf mesh_area = 415.8! Then
            axis_mesh = cover + 9.45
        ElseIf mesh_area = 528.2! Then
            axis_mesh = cover + 10.65
        ElseIf mesh_area = 589.4! Then
            axis_mesh = cover + 11.25
        End If

        Dim Bar_area As Single = bardia ^ 2 * 3.1415926 / 4    'main bar area (mm2)

        Dim def As Single
        ' def is set only for prp = "n": the larger of CS.def and CS.defSuperPonding, capped at
        ' 30. For example, 12 and 18 give 18, and 40 gives 30. Otherwise it keeps its default 0
        ' and adds nothing to the depths below.
        If prp = "n" Then   'this option applies to section property table with no id key and Confirm form
            def = Math.Min(Math.Max(CS.def, CS.defSuperPonding), 30)
        End If

        Dim axis_sag As Single
        axis_sag = slabdepth - Deckht - axis_mesh                'distance from steel force to bottom fibre

        ' Shape ratios for the temperature fits. Each equals 1 at Deck.h = 60, Deck.wtr = 130 and
        ' Slab.h = 250 respectively, and grows as that dimension shrinks. They read the shared
        ' Deck and Slab objects, not the Deckht and slabdepth arguments.
        Dim beta As Double = (60 / Deck.h) ^ 0.4
        Dim tau As Double = (130 / Deck.wtr) ^ 0.3
        Dim sigma As Double = (250 / Slab.h) ^ 0.5
        ' NegativeInfinity marks temperatures not yet computed. When Bar.dia is 0, theta_bar keeps
        ' that value and barstrength_fac stays 0, so every branch below works with a zero bar
        ' force.
        Dim theta_bar As Double = Double.NegativeInfinity
        Dim theta_rib As Double = Double.NegativeInfinity
        Dim theta_cover As Double = Double.NegativeInfinity
        Dim theta_c As Double = Double.NegativeInfinity
        Dim theta_c2, theta_c3 As Double
        Dim theta_rib_t, theta_cover_t, theta_rib_c, theta_cover_c As Double
        Dim str_t, str_c As Double

        ' The mesh level measured from the exposed bottom face is slabdepth - axis_mesh.
        Dim x_t As Single = slabdepth - axis_mesh
        EuroFireTemp(det, beta, tau, sigma, Deckht, x_t, Fire.prd, theta_rib, theta_cover)   'mesh temperature
        ' Mesh temperature averages the rib and cover values by width: top for the rib part and
        ' ttx for the cover part, over trug. For example, 400 and 200 degrees with top = 100, ttx
        ' = 200 and trug = 300 give 80000/300, about 267.
        Dim theta_mesh As Double = (theta_rib * top + theta_cover * ttx) / trug

        ' The bar distance is limited by the web geometry. web_angle is the slope from vertical,
        ' from half the horizontal offset Deck.st - Deck.wtr - Deck.wcr over Deck.h. With vertical
        ' webs the -9999 marker sends x_crit to half the trough width; otherwise x_crit is (Bar.yr
        ' + web_dist)*sin(angle). The bar distance is cut to x_crit only when the crest gap is at
        ' least the trough width.
        If Bar.dia <> 0 Then
            theta_bar = 0
            x_t = Bar.yr
            Dim half_trough As Double = Deck.wtr / 2
            Dim web_angle As Double = Double.NaN
            web_angle = Math.Abs(Deck.st - Deck.wtr - Deck.wcr) / 2
            web_angle = Math.Atan(web_angle / Deck.h)
            Dim web_dist As Double = CDbl(IIf(web_angle <> 0, half_trough / Math.Tan(web_angle), -9999))
            Dim x_crit As Double = CDbl(IIf(web_dist = -9999, Deck.wtr / 2, (x_t + web_dist) * Math.Sin(web_angle)))
            Dim crest_gap As Double = Deck.st - Deck.wcr
            If crest_gap >= Deck.wtr Then x_t = Math.Min(x_t, x_crit)
            ' The distance actually used is stored in the shared Deck.xcrit before the bar
            ' temperature call.
            Deck.xcrit = x_t
            EuroFireBarTemp(det, sigma, x_t, Fire.prd, theta_bar)            'bar temperature
        End If

        ' Deck plate temperatures: the rib fit at x = 0 gives the bottom value and the cover fit
        ' at x = Deck.h gives the top value. EuroFireTemp overwrites both outputs on every call,
        ' so each value is copied out before the next call.
        x_t = 0
        EuroFireTemp(det, beta, tau, sigma, Deckht, x_t, Fire.prd, theta_rib, theta_cover)
        Dim theta_rib_bot As Double = theta_rib
        x_t = Deck.h
        EuroFireTemp(det, beta, tau, sigma, Deckht, x_t, Fire.prd, theta_rib, theta_cover)
        Dim theta_cover_top As Double = theta_cover

        ' Number of whole ribs per metre, truncated by Int: Deck.st = 300 gives 3, and 350 gives
        ' 2.
        Dim nrib As Integer = Int(1000 / Deck.st)
        Dim area_crest As Double = nrib * Deck.wcr * Deck.t
        Dim area_trough As Double = nrib * Deck.wtr * Deck.t
        ' Area-weighted deck temperature: crest and trough areas at their own temperatures, plus
        ' the mean of the two weighted by the combined area. With equal areas this reduces to the
        ' plain mean, so 300 and 700 give 500.
        Dim theta_deck As Double = (area_crest * theta_cover_top + area_trough * theta_rib_bot + (area_crest + area_trough) * (theta_cover_top + theta_rib_bot) / 2) / (2 * (area_crest + area_trough))

        Dim meshstrength As Double = EuroBarStrength(theta_mesh)
        Dim profilestrength As Double = Double.NegativeInfinity
        Dim barstrength_fac As Double = 0.0#
        If Bar.dia <> 0 Then barstrength_fac = EuroBarStrength(theta_bar)
        profilestrength = EuroProfileStrength(theta_deck)

        Dim meshforce As Single
        Dim y_tens As Single
        Dim y_conc As Single
        Dim dy As Single
        Dim width_t As Single

        ' Fibre method. depc is the deck steel area per metre (plate lengths times thickness,
        ' scaled by 1000/trug), and forcec is its force at the reduced profile strength. The bar
        ' force is scaled per metre the same way.
        If hog_typ = 4 Then
            Dim depc As Single = (ttx + 2 * hip + bot) * 1000 / trug * tdeck
            Dim forcec As Single = depc * deckpy * profilestrength
            Dim barforce As Single
            If Bar.dia <> 0 Then
                barforce = barpy * barstrength_fac * Bar_area * 1000 / trug
            Else
                barforce = 0
            End If
            Dim y_comp As Double = 0
            y_tens = 0
            y_conc = 0
            Dim counter As Double = 0
            dy = 0.01
            Dim width_c As Double
            Dim force_t, force_c As Double
            Dim sum_force_c, sum_force_t, sum_mom_c, sum_mom_t, cen_c, cen_t As Double
            Dim depth_total, eff_depth As Double
            ' Layer-by-layer force balance with dy = 0.01 mm. Each pass grows either the tension
            ' zone up from the bottom (y_tens) or the compression zone down from the top (y_comp).
            ' It grows tension when the compression total already exceeds tension plus deck plus
            ' bar force. Each pass calls EuroFireTemp twice, so a 130 mm slab can take over ten
            ' thousand passes.
            Do
                ' Within the deck height the layer width grows linearly from bot to top, evaluated
                ' at the layer's mid-height; above the deck the full pitch trug is concrete.
                If y_tens <= Deckht Then
                    width_t = bot + (top - bot) / Deckht * (y_tens - dy / 2)
                Else
                    width_t = trug
                End If
                ' Compression layers are measured from the top. Once they pass below the level def
                ' + slabdepth - Deckht, their width narrows linearly in the same way.
                If y_comp > def + slabdepth - Deckht Then
                    width_c = bot + (top - bot) / Deckht * (def + slabdepth - y_comp - dy / 2)
                Else
                    width_c = trug
                End If
                x_t = y_tens
                EuroFireTemp(det, beta, tau, sigma, Deckht, x_t, Fire.prd, theta_rib, theta_cover)
                theta_rib_t = theta_rib
                theta_cover_t = theta_cover
                x_t = slabdepth - y_comp
                EuroFireTemp(det, beta, tau, sigma, Deckht, x_t, Fire.prd, theta_rib, theta_cover)
                theta_rib_c = theta_rib
                theta_cover_c = theta_cover
                ' Tension strength uses the rib temperature inside the deck height and the
                ' width-weighted rib and cover temperature above it. The compression side does the
                ' same with EuroConcStrength and Slab.type.
                If y_tens < Deckht Then
                    str_t = EuroConcTensionStrength(theta_rib_t)
                Else
                    theta_c = (theta_rib_t * top + theta_cover_t * ttx) / trug
                    str_t = EuroConcTensionStrength(theta_c)
                End If
                If y_comp > slabdepth + def - Deckht Then
                    str_c = EuroConcStrength(theta_rib_c, Slab.type)
                Else
                    theta_c2 = (theta_rib_c * top + theta_cover_c * ttx) / trug
                    str_c = EuroConcStrength(theta_c2, Slab.type)
                End If
                ' Layer force is width times dy times strength: the tension side uses
                ' ReinfmntForce_mesh as its strength and the compression side uses fc.
                force_t = width_t * dy * ReinfmntForce_mesh * str_t
                force_c = width_c * dy * fc * str_c
                ' Running sums are converted to per metre by 1000/trug. y_conc and cen_c are the
                ' force-weighted centroids of the tension and compression layers, guarded against
                ' division by zero before any force has built up.
                If sum_force_c > sum_force_t + forcec + barforce Then
                    y_tens += dy
                    sum_force_t += force_t * 1000 / trug
                    sum_mom_t += force_t * (y_tens - dy / 2) * 1000 / trug
                    If sum_force_t = 0 Then
                        y_conc = 0
                    Else
                        y_conc = sum_mom_t / sum_force_t
                    End If
                Else
                    y_comp += dy
                    sum_force_c += force_c * 1000 / trug
                    sum_mom_c += force_c * (y_comp - dy / 2) * 1000 / trug
                    If sum_force_c = 0 Then
                        cen_c = 0
                    Else
                        cen_c = sum_mom_c / sum_force_c
                    End If
                End If
                If dy > slabdepth Then Exit Do
                depth_total = y_tens + y_comp
                ' Stops when the two zones together exceed the full depth including def, or when
                ' the compression depth passes xoverd_sag times the effective depth. cen_t
                ' combines the bar (at barpos), the deck (at y_Ctop) and the concrete tension (at
                ' y_conc) into one centroid.
                If depth_total > slabdepth + def Then Exit Do
                cen_t = (barforce * barpos + forcec * y_Ctop + sum_force_t * y_conc) / (barforce + forcec + sum_force_t)
                eff_depth = def + slabdepth - cen_t
                If y_comp > xoverd_sag * eff_depth Then Exit Do
                counter += 1
            Loop
            ' The moment is the lever arm between the two centroids times the smaller of the two
            ' force totals, divided by 1e6 to give kNm per metre.
            If sum_force_c > sum_force_t + forcec + barforce Then
                mfisag = (def + slabdepth - cen_t - cen_c) * (sum_force_t + forcec + barforce) / 1000000.0#
            Else
                mfisag = (def + slabdepth - cen_t - cen_c) * sum_force_c / 1000000.0#
            End If
        ElseIf hog_typ = 3 Then
            ' UK_NCCI_Method sagging. The mesh force and the heated deck force together set a
            ' compression block depth Astbote: force over fc and a 1000 mm width.
            Dim depc As Single = (ttx + 2 * hip + bot) * 1000 / trug * tdeck
            Dim forcec As Single = depc * deckpy * profilestrength
            meshforce = meshpy * meshstrength * mesh_area  'total mesh force
            Dim Astbote As Single = (meshforce + forcec) / fc / 1000      'effective concrete depth (mm)

            Dim dcdelta As Single = 1
            Dim d_cc, axis_mesh_temp, barforce_sag, sum_moment As Single
            ' At most two passes. If the block fits within xoverd_sag times the force-weighted
            ' lever, the first pass exits. Otherwise dcdelta, the ratio of allowed to actual
            ' depth, shrinks the block and the mesh force, and the arms are recomputed once.
            For z As Integer = 1 To 2
                d_cc = slabdepth - Astbote / 2 - y_Ctop + def
                axis_mesh_temp = axis_mesh + def - Astbote / 2
                barforce_sag = meshforce * dcdelta
                sum_moment = (meshforce * (axis_mesh_temp + Astbote / 2) + forcec * (d_cc + Astbote / 2)) / (meshforce + forcec)

                If Astbote <= xoverd_sag * sum_moment Then Exit For
                dcdelta = xoverd_sag * sum_moment / Astbote
                Astbote = Astbote * dcdelta
            Next z

            ' Each force times its distance from the block centre, in N*mm per metre converted to
            ' kNm/m.
            mfisag = (barforce_sag * axis_mesh_temp + forcec * d_cc) / 1000000.0!
        Else
            ' Bar-based sagging for the remaining method types. The reduced bar force over fc*1000
            ' gives the block depth, and the lever runs from the block centre to the bar at
            ' barpos.
            Dim barforce As Single = barpy * barstrength_fac * Bar_area  'total rebar force (N)
            meshforce = meshpy * meshstrength * mesh_area  'total mesh force
            Dim Astbote As Single = barforce / fc / 1000      'effective concrete depth (mm)
            Dim axis_sag_temp As Single = slabdepth - Astbote / 2 - barpos + def
            Dim z1 As Single = barforce
            Dim moment As Single = axis_sag_temp + Astbote / 2

            ' The block is capped at a quarter of the depth from the bar to the top, including
            ' def; beyond that, the block and the bar force are scaled by the same ratio. Example:
            ' 100000 N and fc = 30 give a 3.33 mm block. With slabdepth 130 and barpos 40 the cap
            ' is 22.5, so there is no scaling, the lever is 88.3, and trug = 300 gives mfisag of
            ' about 29.4 kNm/m.
            If Astbote > moment / 4 Then
                Dim d_cc As Single = moment / 4 / Astbote
                Astbote = Astbote * d_cc
                z1 = barforce * d_cc
                axis_sag_temp = slabdepth - Astbote / 2 - barpos + def  'recalculate
            End If
            ' The bar force is per rib, so 1000/trug turns it into a per-metre value before the
            ' 1e6 conversion to kNm.
            mfisag = axis_sag_temp * z1 * 1000 / trug / 1000000.0#         'total sagging moment per metre
        End If

        mfihog = 0

        ' Fibre hogging mirrors the sagging loop with the faces swapped. Compression grows up from
        ' the bottom (y_tens) using EuroConcStrength, tension grows down from the top (y_hogt)
        ' using the mesh-based tension strength, and the zone with the smaller running force grows
        ' next.
        If hog_typ = 4 Then
            Dim y_hogt As Double = 0
            y_tens = 0
            Dim theta_rib_b As Double = 0
            Dim theta_cover_b As Double = 0
            Dim theta_rib_h As Double = 0
            Dim theta_cover_h As Double = 0
            Dim force_hc As Double = 0
            Dim sum_hc As Double = 0
            y_conc = 0
            dy = 0.01
            Dim width_h As Double
            Dim str_hc, str_ht, force_ht As Double
            Dim sum_ht, mom_hc, mom_ht, cen_ht, depth_h, eff_depth_h, counter_h As Double
            Do
                If y_tens <= Deckht Then
                    width_t = bot + (top - bot) / Deckht * (y_tens - dy / 2)
                Else
                    width_t = trug
                End If
                ' Tension layers are measured from the top, so they narrow into the deck trapezoid
                ' once y_hogt passes slabdepth - Deckht. No def is added on this side.
                If y_hogt > slabdepth - Deckht Then
                    width_h = bot + (top - bot) / Deckht * (slabdepth - y_hogt - dy / 2)
                Else
                    width_h = trug
                End If
                x_t = y_tens
                EuroFireTemp(det, beta, tau, sigma, Deckht, x_t, Fire.prd, theta_rib, theta_cover)
                theta_rib_b = theta_rib
                theta_cover_b = theta_cover
                x_t = slabdepth - y_hogt
                EuroFireTemp(det, beta, tau, sigma, Deckht, x_t, Fire.prd, theta_rib, theta_cover)
                theta_rib_h = theta_rib
                theta_cover_h = theta_cover
                If y_tens < Deckht Then
                    str_hc = EuroConcStrength(theta_rib_b, Slab.type)
                Else
                    theta_c = (theta_rib_b * top + theta_cover_b * ttx) / trug
                    str_hc = EuroConcStrength(theta_c, Slab.type)
                End If
                If y_hogt > slabdepth - Deckht Then
                    str_ht = EuroConcTensionStrength(theta_rib_h)
                Else
                    theta_c3 = (theta_rib_h * top + theta_cover_h * ttx) / trug
                    str_ht = EuroConcTensionStrength(theta_c3)
                End If
                force_hc = width_t * dy * fc * str_hc
                force_ht = width_h * dy * ReinfmntForce_mesh * str_ht
                If sum_hc < sum_ht Then
                    y_tens += dy
                    sum_hc += force_hc * 1000 / trug
                    mom_hc += force_hc * (y_tens - dy / 2) * 1000 / trug
                    If sum_hc = 0 Then
                        y_conc = 0
                    Else
                        y_conc = mom_hc / sum_hc
                    End If
                Else
                    y_hogt += dy
                    sum_ht += force_ht * 1000 / trug
                    mom_ht += force_ht * (y_hogt - dy / 2) * 1000 / trug
                    If sum_ht = 0 Then
                        cen_ht = 0
                    Else
                        cen_ht = mom_ht / sum_ht
                    End If
                End If
                If dy > slabdepth Then Exit Do
                depth_h = y_tens + y_hogt
                If depth_h > slabdepth Then Exit Do
                eff_depth_h = slabdepth - cen_ht
                ' Stops when the compression depth passes 90% of xoverd_hog times the depth to the
                ' tension centroid, or when the zones fill the slab.
                If y_tens > 0.9 * xoverd_hog * eff_depth_h Then Exit Do
                counter_h += 1
            Loop
            ' Uses the smaller force total times the arm between the centroids. When no
            ' compression has built up (sum_hc = 0), the tension total is used.
            If sum_hc > sum_ht Or sum_hc = 0 Then
                mfihog = (slabdepth - y_conc - cen_ht) * sum_ht / 1000000.0#
            Else
                mfihog = (slabdepth - y_conc - cen_ht) * sum_hc / 1000000.0#
            End If
        ElseIf hog_typ = 3 Or hog_typ = 2 Then
            ' Layered hogging for the standard and UK NCCI methods. Compression layers of 0.1 mm
            ' grow up from the bottom until their force per metre exceeds meshforce or the depth
            ' reaches 90% of xoverd_hog times d_hog. cm accumulates each layer's force times its
            ' distance to the mesh.
            Dim d_hog As Single = slabdepth - axis_mesh
            Dim cc As Single = 0
            Dim cm As Single = 0
            dy = 0.1    'depth step for integration
            Dim conc_str As Double = Double.NegativeInfinity
            Dim force_layer As Single
            Do
                y_tens += dy
                If y_tens > 0.9 * xoverd_hog * d_hog Then Exit Do
                ' The layer width widens linearly from bot at the bottom face. The layer
                ' temperature is the rib value inside the deck height and the width-weighted value
                ' above it.
                width_t = bot + (top - bot) / Deckht * (y_tens - dy / 2)
                x_t = y_tens
                EuroFireTemp(det, beta, tau, sigma, Deckht, x_t, Fire.prd, theta_rib, theta_cover)
                If y_tens < Deckht Then
                    conc_str = EuroConcStrength(theta_rib, Slab.type)
                Else
                    theta_c = (theta_rib * top + theta_cover * ttx) / trug
                    conc_str = EuroConcStrength(theta_c, Slab.type)
                End If
                force_layer = width_t * dy * conc_str * fc
                cc += force_layer * 1000 / trug
                cm += force_layer * (slabdepth - axis_mesh - y_tens) * 1000 / trug
                If cc > meshforce Then Exit Do
            Loop
            ' y_conc is the force-weighted lever arm to the mesh. The moment uses meshforce when
            ' the compression exceeds it, otherwise the compression actually built up.
            y_conc = cm / cc
            If cc > meshforce Then
                mfihog = y_conc * meshforce / 1000000.0!
            Else
                mfihog = y_conc * cc / 1000000.0!
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shallow-deck fire check that takes temperatures from FireDataArray through FireTemP and
    ''' strength factors from Barstrength and Concstrength. Sagging uses the mesh-plus-deck method
    ''' when design_option is 3 and the bottom bar method otherwise. Hogging is added for any
    ''' design_option other than 1. Each FireTemP call is followed by an exit on lError_Code, which
    ''' leaves mfisag and mfihog at their last assigned values.
    ''' </summary>
    Sub FireShallow(ByRef dd As String, ByRef Deckht As Single, ByRef trug As Single, ByRef bot As Single, ByRef ttx As Single, ByRef top As Single, ByRef det As String, ByRef tdeck As Single, ByRef fr As Single, ByRef conc_type As Single, ByRef slabdepth As Single, ByRef mesh_area As Single, ByRef cover As Single, ByRef bardia As Single, ByRef barpos As Single, ByRef barpy As Single, ByRef meshpy As Single, ByRef fc As Single, ByRef deckpy As Single, ByRef prp As String, ByRef design_option As Single, ByRef mfisag As Single, ByRef mfihog As Single, ByRef xoverd_hog As Single, ByRef xoverd_sag As Single, ByRef onceFlag As Integer)
        Dim theta_bar_b As Single
        Dim Pcr As Single
        Dim barpystrength As Single
        Dim y_Cbotm As Single

        mfisag = 0                             'initialize
        mfihog = 0                             'initialize

        ' top is ByRef and is replaced by trug - ttx. The geometry values below (hip, y_Ctop,
        ' top2, x1) are computed the same way as in EuroFireShallow.
        top = trug - ttx
        Dim bott2 As Single
        Dim hip As Single
        bott2 = (top - bot) / 2
        hip = Math.Sqrt(Deckht * Deckht + bott2 * bott2)                                                              'mm
        Dim y_Ctop As Single
        y_Ctop = (ttx * (Deckht - tdeck / 2) + hip * Deckht / 2 + bot * tdeck / 2) / (ttx + hip + bot)
        Dim top2 As Single
        top2 = (trug - top) / 2
        Dim x1 As Single
        x1 = bot / 2

        Dim Bar_dia_wire As Single = 0.0#
        If mesh_area = 98 Then
            Bar_dia_wire = 5
        ElseIf mesh_area = 142 Then
            Bar_dia_wire = 6
        ElseIf mesh_area = 193 Then
            Bar_dia_wire = 7
        ElseIf mesh_area = 252 Then
            Bar_dia_wire = 8
        ElseIf mesh_area = 393 Then
            Bar_dia_wire = 10
        ElseIf mesh_area = 83.8! Then
            Bar_dia_wire = 4
        ElseIf mesh_area = 147.2! Then
            Bar_dia_wire = 5.3
        ElseIf mesh_area = 185.6! Then
            Bar_dia_wire = 6
        ElseIf mesh_area = 207.9! Then
            Bar_dia_wire = 6.3
        ElseIf mesh_area = 264.1! Then
            Bar_dia_wire = 7.1
        ElseIf mesh_area = 294.7! Then
            Bar_dia_wire = 7.5
        End If

        Dim axis_mesh As Single
        If Bar_dia_wire <> 0 Then                                                              'obtain distance from top c face concrete (saddle level) to top of mesh (mm)
            axis_mesh = cover + Bar_dia_wire / 2
        ElseIf mesh_area = 284 Then
            axis_mesh = cover + 9
        ElseIf mesh_area = 386 Then
            axis_mesh = cover + 10.5
        ElseIf mesh_area = 504 Then
            axis_mesh = cover + 12
        ElseIf mesh_area = 786 Then
            axis_mesh = cover + 15
        ElseIf mesh_area = 167.6! Then
            axis_mesh = cover + 6
        ElseIf mesh_area = 294.4! Then
            axis_mesh = cover + 7.95
        ElseIf mesh_area = 371.2! Then
            axis_mesh = cover + 9
        ElseIf mesh_area = 415.8! Then
            axis_mesh = cover + 9.45
        ElseIf mesh_area = 528.2! Then
            axis_mesh = cover + 10.65
        ElseIf mesh_area = 589.4! Then
            axis_mesh = cover + 11.25
        Else
            ' An area in neither list falls back to the cover alone.
            axis_mesh = cover
        End If

        Dim Bar_area As Single = bardia ^ 2 * 3.1415926 / 4    'main bar area (mm2)
        Dim def As Single
        If prp = "n" Then   'this option applies to section property table with no id key and Confirm form
            ' modUTIL.MIN and MAX give the same def, capped at 30, as in EuroFireShallow; other
            ' prp values set def to 0 explicitly.
            def = modUTIL.MIN(modUTIL.MAX(CS.def, CS.defSuperPonding), 30)
        Else
            def = 0
        End If

        Dim ddeckht As Single

        ddeckht = slabdepth + def
        ' Pcr reduces the deck force when design_option is 3. Only details "A" and "B" with 60, 90
        ' or 120 minutes set it, so any other combination leaves it at 0 and the deck carries no
        ' force.
        If det = "A" Then

            If fr = 60 Then
                Pcr = 0.13
            End If
            If fr = 90 Then
                Pcr = 0.08
            End If
            If fr = 120 Then
                Pcr = 0.035
            End If
        ElseIf det = "B" Then
            If fr = 60 Then
                Pcr = 0.12
            End If
            If fr = 90 Then
                Pcr = 0.07
            End If
            If fr = 120 Then
                Pcr = 0.035
            End If

        End If
        If fr > 120 Then Pcr = 0

        Dim axis_sag, x_t As Single
        axis_sag = slabdepth - Deckht - axis_mesh                'distance from steel force to bottom fibre
        x_t = axis_sag
        Dim theta_t As Single = 0
        Dim theta_bar_t As Single = 0
        Dim theta_rib As Single = 0
        ' FireTemP is called with u1 = theta_t = 0, so it returns the plain table interpolation at
        ' x_t without a limiting temperature. x_t is ByRef and comes back clamped to between 10.01
        ' and 99.99.
        FireTemP(theta_bar_b, x_t, theta_t, theta_bar_t, theta_rib, fr, conc_type)               'bar temp at bottom
        ' FireTemP sets the shared lError_Code when the table lookup throws. The routine then
        ' stops at once, and the caller sees the same shared code.
        If lError_Code <> 0 Then Exit Sub

        Barstrength(barpystrength, theta_bar_b)                                                'obtain bar strength reduction factor

        ' meshforce is the mesh force at the bottom-level temperature. sum_mom_mesh weights it by
        ' top2, its width share in the average below.
        Dim meshforce As Single = meshpy * barpystrength * mesh_area  'total rebar force
        Dim sum_mom_mesh As Single = meshforce * top2

        Dim effDepth As Single
        ' Detail "A" takes the mesh temperature at axis_sag + Deckht and scales the force by
        ' (trug/2 - top2)/(trug/2). effDepth then holds this scaled force and serves as the mesh
        ' force in everything below.
        If det = "A" Then
            x_t = axis_sag + Deckht
            theta_t = 0
            theta_bar_t = 0
            theta_rib = 0
            FireTemP(theta_bar_b, x_t, theta_t, theta_bar_t, theta_rib, fr, conc_type)       'bar temp at top
            If lError_Code <> 0 Then Exit Sub

            Barstrength(barpystrength, theta_bar_b)                                   'obtain bar strength reduction factor

            meshforce = meshpy * barpystrength * mesh_area                                         'total rebar force
            Dim barforce_sag As Single = meshforce * (trug / 2 - top2)
            effDepth = barforce_sag / (trug / 2)
        Else
            ' Other details split width bott2 + x1 into 25 strips. Each strip's temperature is
            ' taken at its mid position, projected onto the height by Deckht/slant and clamped to
            ' at least axis_sag; the upper clamp at axis_sag + Deckht applies only to strips
            ' beyond bott2. effDepth is the width-weighted mesh force over top2 + x1 + bott2.
            Dim slant As Single = (Deckht ^ 2 + bott2 ^ 2) ^ 0.5
            Dim nstrip As Single = 25
            Dim sum_area_bot As Single = 0
            Dim moment As Single

            For lyr As Single = 0 To nstrip - 1                                         'calculate area wire divided by nstrip

                moment = (lyr + 0.5) * (bott2 + x1) / nstrip + y_Cbotm      'distance from top layer to bottom deck force
                x_t = moment * Deckht / slant                                     'get temperature at 1/2 height of layer
                If x_t < axis_sag Then x_t = axis_sag                               'set x_t as axis_sag if x_t < axis_sag
                If moment > y_Cbotm + bott2 Then                                         ' deck detail is at half height of deck
                    If x_t > Deckht + axis_sag Then x_t = Deckht + axis_sag
                End If
                theta_t = 0
                theta_bar_t = 0
                theta_rib = 0
                FireTemP(theta_bar_b, x_t, theta_t, theta_bar_t, theta_rib, fr, conc_type)   'bar temp at layer
                If lError_Code <> 0 Then Exit Sub

                Barstrength(barpystrength, theta_bar_b)                   'obtain bar strength reduction factor

                meshforce = meshpy * barpystrength * mesh_area  'total rebar force
                sum_area_bot = sum_area_bot + meshforce * (bott2 + x1) / nstrip    'total area using trapezoidal method
            Next lyr
            effDepth = (sum_mom_mesh + sum_area_bot) / (top2 + x1 + bott2)
        End If

        Dim forcec As Single
        Dim Astbote As Single
        Dim sum_moment As Single
        ' Mesh-plus-deck sagging: forcec is the deck force per metre reduced by Pcr, and the block
        ' depth Astbote is the mesh and deck force over fc*1000.
        If design_option = 3 Then
            Dim depc As Single = (ttx + 2 * hip + bot) * 1000 / trug * tdeck
            forcec = depc * deckpy * Pcr
            Astbote = (effDepth + forcec) / fc / 1000      'effective concrete depth (mm)
            Dim z As Integer = 1
            Dim vdis As Single = 1
            Dim moment1, barcof, barforce_hog As Single
            ' Up to two passes. When the block is deeper than 0.9*xoverd_sag times the
            ' force-weighted lever, vdis scales the block, the mesh force and forcec, and the arms
            ' are recomputed.
            For z = 1 To 2
                moment1 = slabdepth + def - Astbote / 2 - y_Ctop
                barcof = axis_mesh + def - Astbote / 2
                barforce_hog = effDepth * vdis
                forcec = forcec * vdis
                sum_moment = (effDepth * (barcof + Astbote / 2) + forcec * (moment1 + Astbote / 2)) / (effDepth + forcec)                      'total sagging moment
                If Astbote <= 0.9 * xoverd_sag * sum_moment Then Exit For
                vdis = 0.9 * xoverd_sag * sum_moment / Astbote
                Astbote = Astbote * vdis
            Next z
            ' Moment per metre: the scaled mesh force times its arm barcof, plus the deck force
            ' times its arm moment1, converted from N*mm to kNm.
            mfisag = (barforce_hog * barcof + forcec * moment1) / 1000000.0!                          'Fire sagging allowable moment (kNm/m)
        Else
            ' Bar method. The bar temperature comes from FireTemP with u1 = u2 = sqrt(barpos^2 +
            ' x1^2) and u3 = barpos, so FireTemP's limiting temperature can replace the table
            ' value. The block is then capped at a quarter of the lever, as in EuroFireShallow.
            x_t = barpos
            Dim lvbeamwb As Single = Math.Sqrt(x_t ^ 2 + x1 ^ 2)
            Dim lvbeamw As Single = lvbeamwb
            Dim lvbeam As Single = x_t
            FireTemP(theta_bar_b, x_t, lvbeamwb, lvbeamw, lvbeam, fr, conc_type)                   'bar temp at bottom
            If lError_Code <> 0 Then Exit Sub

            Barstrength(barpystrength, theta_bar_b)                                   'obtain bar strength reduction factor
            Dim barforce_sag As Single = barpy * barpystrength * Bar_area  'total rebar force (N)
            Astbote = barforce_sag / fc / 1000      'effective concrete depth (mm)
            Dim axis_sag_temp As Single = slabdepth - Astbote / 2 - barpos + def
            Dim z1 As Single = barforce_sag
            Dim moment As Single = axis_sag_temp + Astbote / 2

            If Astbote > moment / 4 Then
                Dim d_cc As Single = moment / 4 / Astbote
                Astbote = Astbote * d_cc
                z1 = barforce_sag * d_cc
                axis_sag_temp = slabdepth - Astbote / 2 - barpos + def  'recalculate
            End If
            mfisag = axis_sag_temp * z1 * 1000 / trug / 1000000.0#         'total sagging moment per metre
        End If

        mfihog = 0
        ' Hogging integration in 0.1 mm layers up from the bottom. Each layer's half-width (x1
        ' plus slope pcr2 times depth) is split into h = 15 cells, each cell's temperature comes
        ' from three distances, and the force is doubled for the mirrored half. Integration stops
        ' at 90% of xoverd_hog times d_hog or once the compression exceeds effDepth.
        If design_option <> 1 Then
            Dim d_hog As Single = slabdepth - axis_mesh
            Dim cc As Single = 0
            Dim cm As Single = 0
            Dim h As Single = 15
            Dim dy As Single = 0.1    'depth step for integration
            Dim pcr2 As Single = (top - bot) / 2 / Deckht
            Dim costop As Single = Math.Cos(Math.Atan(pcr2))    'cos angle rotation due to bot flange roll
            Dim area As Single = 0
            Dim y As Single = 0
            Dim e As Single = 1
            Dim width_h, dya, a_pos, dist_a, dist_b, dist_c As Single

            Do
                y = y + dy
                If y > 0.9 * xoverd_hog * d_hog Then Exit Do
                width_h = x1 + (y - dy / 2) * pcr2
                dya = width_h / h
                For j As Single = 1 To h
                    a_pos = j * dya - dya / 2
                    ' x_t is the cell position rotated by costop and limited to the layer depth y.
                    ' dist_b combines the remaining width and y by Pythagoras, and dist_c is the
                    ' depth; all three go to FireTemP as u1 to u3.
                    x_t = a_pos * costop
                    If y < x_t Then x_t = y
                    dist_a = x_t
                    dist_b = Math.Sqrt((width_h - a_pos + x1) ^ 2 + y ^ 2)
                    dist_c = y
                    FireTemP(theta_bar_b, x_t, dist_a, dist_b, dist_c, fr, conc_type)
                    If lError_Code <> 0 Then Exit Sub

                    ' Concstrength returns the factor in e. theta_bar_b is passed ByRef and is
                    ' raised to at least 100.01.
                    Concstrength(e, theta_bar_b, conc_type)
                    forcec = dya * dy * e * fc * 2

                    cc = cc + forcec * 1000 / trug
                    cm = cm + forcec * (slabdepth - axis_mesh - y) * 1000 / trug
                Next
                If cc > effDepth Then Exit Do
            Loop
            ' Average lever arm from the mesh to the compression, times the smaller of the
            ' compression built up and effDepth, in kNm per metre.
            sum_moment = cm / cc
            If cc > effDepth Then
                mfihog = sum_moment * effDepth / 1000000.0!
            Else
                mfihog = sum_moment * cc / 1000000.0!
            End If
        End If

    End Sub
    ''' <summary>
    ''' Looks up a temperature in FireDataArray by fire rating row and distance column, then may
    ''' replace it with a limiting temperature computed from three distances. Row hr is 1, 3, 5 and
    ''' so on up to 13 for 0 to 240 minutes, plus 1 when conc_type is 1; an unlisted rating leaves
    ''' hr at 0. cc is ByRef, so the caller's value is clamped to between 10.01 and 99.99.
    ''' </summary>
    Public Sub FireTemP(ByRef ctemp As Single, ByRef cc As Single, ByRef u1 As Single, ByRef u2 As Single, ByRef u3 As Single, ByRef fr As Single, ByRef conc_type As Single)
        Dim hr As Single
        Dim tlim As Single
        Dim ueff As Single

        Select Case fr
            Case Is = 0
                hr = 1
            Case Is = 30
                hr = 3
            Case Is = 60
                hr = 5
            Case Is = 90
                hr = 7
            Case Is = 120
                hr = 9
            Case Is = 180
                hr = 11
            Case Is = 240
                hr = 13
        End Select
        If conc_type = 1 Then hr = hr + 1
        If cc <= 10 Then
            cc = 10.01
        End If
        If cc >= 99.99 Then
            cc = 99.99
        End If

        ' zone = Int(cc/10) runs from 1 to 9, and the value is interpolated between columns zone
        ' and zone + 1. Example: fr = 60, conc_type 0 and cc = 45 give row 5, zone 4, and the
        ' midpoint of FireDataArray(5,4) and FireDataArray(5,5).
        Dim zone As Single = Int(cc / 10)
        Try
            ctemp = FireDataArray(hr, zone) + (FireDataArray(hr, zone + 1) - FireDataArray(hr, zone)) * (cc - 10 * zone) / 10
        Catch ex As System.Exception
            ' Any exception from the lookup, such as missing or too-short table data, is turned
            ' into the shared error fields, and ctemp is left unchanged.
            lError_Code = &H800407D0
            lError_Message = "Fire data are not supplied or insufficient. Use addFireDataMethod to supply fire data."
            lError_Source = "Sub FireTemp: Module: Fire.vb"

            Exit Sub
        End Try

        ' Rounds to a whole degree, halves going up for positive values: 412.5 becomes 413.
        ctemp = Int(ctemp + 0.5)

        ' u1 = 0 requests a plain table lookup. Callers pass 0 when no limiting temperature is
        ' wanted.
        If u1 = 0 Then Exit Sub

        ' Short distances (u1 or u2 under 50, or u3 under 35) keep the table value. Otherwise ueff
        ' = 1/(1/sqrt(u1) + 1/sqrt(u2) + 1/sqrt(u3)), and the limit falls linearly with ueff,
        ' capped per rating. Example: u1 = u2 = u3 = 50 give ueff of about 2.36 and, for 60
        ' minutes, tlim of about 1175 - 825 = 350.
        If u1 < 50 Or u2 < 50 Or u3 < 35 Then
            tlim = 0
        Else
            ueff = 1 / u1 ^ 0.5 + 1 / u2 ^ 0.5 + 1 / u3 ^ 0.5
            ueff = 1 / ueff
            Select Case fr
                Case 60
                    tlim = 1175 - 350 * ueff
                    If tlim > 810 Then tlim = 810
                Case 90
                    tlim = 1285 - 350 * ueff
                    If tlim > 880 Then tlim = 880
                Case 120
                    tlim = 1370 - 350 * ueff
                    If tlim > 930 Then tlim = 930
                Case 180
                    tlim = 1490 - 350 * ueff
                    If tlim > 1000 Then tlim = 1000
                Case 240
                    tlim = 1575 - 350 * ueff
                    If tlim > 1050 Then tlim = 1050
            End Select
            ' Type 1 concrete scales the rise above 20 degrees by 0.9, so 350 becomes 20 + 330*0.9
            ' = 317. A nonzero limit then replaces the table value.
            If conc_type = 1 Then tlim = 20 + (tlim - 20) * 0.9
            If tlim <> 0 Then ctemp = tlim
        End If
    End Sub

    ''' <summary>
    ''' Reinforcement reduction factor by straight-line interpolation in a table whose entry k is
    ''' the value at k*100 degrees. Both arguments are ByRef: fac receives the factor, and t is
    ''' raised to 100.01 in the caller's variable when it is lower.
    ''' </summary>
    Sub Barstrength(ByRef fac As Single, ByRef t As Single)
        Dim effStrength(12) As Single
        Dim i As Single
        '****** Eurocode 4 part 1.2, pg.87
        effStrength(1) = 1
        effStrength(2) = 1
        effStrength(3) = 1
        effStrength(4) = 0.94
        effStrength(5) = 0.67
        effStrength(6) = 0.4
        effStrength(7) = 0.12
        effStrength(8) = 0.11
        effStrength(9) = 0.08
        effStrength(10) = 0.05
        effStrength(11) = 0.03
        effStrength(12) = 0.0#
        '************************
        If t < 100.01 Then t = 100.01
        ' Example: t = 550 gives i = 5 and fac = 0.67 + (0.4 - 0.67)*0.5 = 0.535.
        i = Int(t / 100)
        fac = effStrength(i) + ((effStrength(i + 1) - effStrength(i)) * (t - (i * 100))) / 100
    End Sub
    '*****************************************************************************
    Sub Concstrength(ByRef fac As Single, ByRef t As Single, ByRef conc_type As Single)

        ' Concrete reduction factor with two tables: one for conc_type 0 and one for any other
        ' value, interpolated as in Barstrength. The type 0 table starts at 0.95 at 100 degrees,
        ' so a clamped low temperature still gives 0.95. Example: conc_type 1 and t = 450 give
        ' 0.88 + (0.76 - 0.88)*0.5 = 0.82.
        Dim effStrength(12) As Single
        Dim i As Single

        '****** Eurocode 4 part 1.2, pg.87
        If conc_type = 0 Then
            effStrength(1) = 0.95
            effStrength(2) = 0.9
            effStrength(3) = 0.85
            effStrength(4) = 0.75
            effStrength(5) = 0.6
            effStrength(6) = 0.45
            effStrength(7) = 0.3
            effStrength(8) = 0.15
            effStrength(9) = 0.08
            effStrength(10) = 0.04
            effStrength(11) = 0.01
            effStrength(12) = 0.0#
        Else
            effStrength(1) = 1
            effStrength(2) = 1
            effStrength(3) = 1
            effStrength(4) = 0.88
            effStrength(5) = 0.76
            effStrength(6) = 0.64
            effStrength(7) = 0.52
            effStrength(8) = 0.4
            effStrength(9) = 0.28
            effStrength(10) = 0.16
            effStrength(11) = 0.04
            effStrength(12) = 0.0#
        End If
        '************************
        If t < 100.01 Then t = 100.01
        i = Int(t / 100)
        fac = effStrength(i) + ((effStrength(i + 1) - effStrength(i)) * (t - (i * 100))) / 100

    End Sub
    '*****************************************************************************
    Public Sub ABF(ByRef FAIL As Boolean)
        ' Fibre moment-curvature analysis of the slab in fire, run only when Fibre.Flag is set. It
        ' copies point and distributed loads from lLoad into the load arrays, finds the extremes
        ' of the resistance curve, and sends single or short spans to ssdesign. For continuous
        ' spans it searches for the middle support force P_cen, or in high-rotation mode the
        ' support curvature FindPhi, that brings the deflection at support node segS to within
        ' plus or minus 10. It then stores sample points, reactions and bond results in Fire and
        ' the Fibre outputs; FAIL is set to False, and the outcome is reported through Pass and
        ' msg.
        Dim i As Long
        Dim j As Integer
        Dim FB As Single
        Dim Counter As Long
        Dim SLW As Single
        Dim Phi_Current, M_current As Single
        Dim ms As Single
        Dim bjh, limit_span_depth_ratio As Single
        Dim fscp, fscr, fscz As Single
        Dim ff1, f04, P_cen_prev As Single
        Dim Limtval, LimtM, PcenLim, Limttemp, PcenLimS, Ld1, Step_ctr As Single
        Dim Check3 As Single
        Dim Check33 As Long
        Dim ForcePass As Boolean
        Dim AngleTotal, smacamy, smacamx, Cur_rad, fnnd2 As Single
        Dim Sum_moment As Single
        Dim tbl_cycl As Long

        If Not Fibre.Flag Then Exit Sub

        'Reset some variables.
        MaxRot = False
        msg = ""            'clear messages
        Defl_max = 0        ' Maximum deflection
        ReactA_Tot = 0      ' Total reaction at left
        ReactB_Tot = 0      ' total reaction at right

        Counter = 1
        ' 49 segments: segment i is represented by its midpoint at (i - 0.5)*span/49.
        nseg = 49                                                   'number of segments

        'Apply modified data only when py is less than the reference yield
        If Deck.py < Deck.FibreDataRefYield And Not Fibre.Flag_modifyMRCurve Then
            ' When the deck yield is below the fibre data reference yield, the resistance curve is
            ' rescaled. Fibre.Flag_modifyMRCurve prevents a second rescale, because Modify_MRCurve
            ' overwrites Mom_Res in place.
            Call Modify_MRCurve()
            Call_Modify_MRCurve = False
            Fibre.Flag_modifyMRCurve = True
        End If

        'Allocate and define PCL and PCLWid arrays for partial concrete load effects
        numPtL = NUMALR             'Number of locations that PCL effects are applied
        ' Point loads: column 1 of lLoad.ALR, scaled by 1000, is the load, column 2 the width and
        ' column 4 the position along the span. The arrays are used 1-based.
        If numPtL > 0 Then
            ReDim PtL(numPtL)           'Applied load
            ReDim PtWid(numPtL)         'Width of application
            ReDim locPtL(numPtL)        'location of PCL effects along the span

            For i = 1 To numPtL
                PtL(i) = lLoad.ALR(i, 1) * 1000!
                PtWid(i) = lLoad.ALR(i, 2)
                locPtL(i) = lLoad.ALR(i, 4)
            Next

        End If

        'Allocate and define distributed load arrays
        numAD = NUMALL
        ' Distributed loads: columns 1, 2, 4 and 5 of lLoad.all give intensity, width, start and
        ' end positions.
        If numAD > 0 Then
            ReDim ADL(numAD)
            ReDim ADLWid(numAD)
            ReDim ADL_start(numAD)
            ReDim ADL_end(numAD)

            For i = 1 To numAD
                ADL(i) = lLoad.all(i, 1)              'applied load distributed load
                ADLWid(i) = lLoad.all(i, 2)           'Not used for the moment: Width of distribution
                ADL_start(i) = lLoad.all(i, 4)
                ADL_end(i) = lLoad.all(i, 5)
            Next

        End If

        '**************************************************************************
        'Introduce value of slab load
        SLW = Fire.SLW + FIL

        'Set min and max moment from values in moment resistance array
        Min_mom = 0
        Max_mom = 0

        ' Scans all DataPts points for the most negative and most positive resistance (held in
        ' N*mm by the 1e6 factor) and the curvature at each. The loop body runs at least once.
        i = 1
        Do
            Phi_Current = Phi(i)
            M_current = Mom_Res(i)
            If Min_mom > M_current * 1000000.0# Then
                Min_mom = M_current * 1000000.0#
                Phi_Min_mom = Phi_Current
            End If

            If Max_mom < M_current * 1000000.0# Then
                Max_mom = M_current * 1000000.0#
                Phi_Max_mom = Phi_Current
            End If

            i = i + 1
            If i > DataPts Then Exit Do
        Loop

        'Find where the moment changes from sagging to hogging
        i = 1
        ' rw_pos(1) becomes the first index with a positive resistance after a negative one, where
        ' the curve changes sign. find_rots starts every search from this index.
        Do
            If Mom_Res(i) < 0 Then
                sign = -1
            ElseIf Mom_Res(i) > 0 And sign = -1 Then
                sign = 1
                rw_pos(1) = i
                Exit Do
            End If
            i = i + 1
        Loop

        '**************************************************************************
        'Note if Phi_max is altered by the user, it relates only to deflection and not ultimate results
        max_strain = 0.15
        ' Maximum curvature for a strain of 0.15 at both faces; Slab.h = 130 gives 0.3/130, about
        ' 0.0023. FindPhi_inc is one hundredth of the curvature range above the point of peak
        ' positive resistance.
        Phi_max = (2 * max_strain) / Slab.h  'maximum curvature

        FindPhi_inc = (Phi_max - Phi_Max_mom) / 100

        FAIL = False

        '*************************************************************************
        'Is this slab a simple or continuous section
        If SpanType = spanType_index.stSINGLE Or Fire.Span1 < 3000 And (Fire.Span1 / Slab.h) < 16 Or Fire.Span2 < 3000 And (Fire.Span2 / Slab.h) < 16 Then

            ' Reached for a single span, or when either span is under 3000 with a span-to-depth
            ' ratio under 16. And binds tighter than Or, so each length test pairs with its own
            ' ratio test.
            Call ssdesign(Counter)

        Else

            'More meaningful variable name is: midsupportindex
            If Fire.Span1 = Fire.Span2 Then
                ' segS is the support node. Equal spans put it at Int(49/2 + 1) = 25, the middle
                ' segment. Otherwise it is the segment containing Span1: Span1 = 3000 with
                ' FibreSpan = 7000 gives Int(3000/142.86) + 1 = 22.
                segS = Int(nseg / 2 + 1)
            Else
                segS = Int(Fire.Span1 / (Fire.FibreSpan / nseg)) + 1         'determine the support node
                ms = (segS - 0.5) * (Fire.FibreSpan / nseg)
            End If

            'Initial sagging moment from SLW
            For i = 1 To nseg
                xl = Fire.FibreSpan * (i - 0.5) / nseg                    'location based on pw length
                ' Simply supported self-weight moment over the whole FibreSpan, SLW*x*(L - x)/2 at
                ' each midpoint. It is stored negative, matching the sign the curve uses on its
                ' negative side.
                Fire.mom(i) = -SLW * xl * (Fire.FibreSpan - xl) / 2        'positive moment
            Next i
            '**************************************************************************
            ' Add effect of PCL to moments along beam

            If numPtL > 0 Then
                SumPtLa = 0
                SumPtLb = 0

                For i = 1 To numPtL
                    SumPtLa = SumPtLa + PtL(i) * (Fire.FibreSpan - locPtL(i))
                    SumPtLb = SumPtLb + PtL(i) * locPtL(i)
                Next

                ' End reactions from point loads by statics over the full span. At each midpoint
                ' the moment is -RA*x plus P*(x - a) for each load to the left of x, with the same
                ' sign convention as the self-weight moment.
                ReactionA = SumPtLa / Fire.FibreSpan
                ReactionB = SumPtLb / Fire.FibreSpan

                For i = 1 To nseg
                    xl = Fire.FibreSpan * (i - 0.5) / nseg
                    PtL_mom = -ReactionA * xl
                    For j = 1 To numPtL                     'For partial concrete load effects, check if current step is within load extents
                        If xl > locPtL(j) Then
                            PtL_mom = PtL_mom + PtL(j) * (xl - locPtL(j)) 'find moment towards right of load point
                        End If
                    Next
                    Fire.mom(i) += PtL_mom
                Next i

                ReactA_Tot = ReactA_Tot + ReactionA
                ReactB_Tot = ReactB_Tot + ReactionB

            End If

            '**************************************************************************
            'Add moments from distributed loading
            If numAD > 0 Then
                SumADLa = 0
                SumADLb = 0

                For i = 1 To numAD
                    ' For the reactions, each distributed patch acts as its resultant w*(end -
                    ' start) at the patch midpoint. At a point inside the patch only the loaded
                    ' length to its left contributes, w*(x - start)^2/2. Beyond the patch the
                    ' whole resultant acts at its midpoint.
                    SumADLa = SumADLa + ADL(i) * (ADL_end(i) - ADL_start(i)) * (Fire.FibreSpan - (ADL_start(i) + (ADL_end(i) - ADL_start(i)) / 2)) 'Mom acts left to right
                    SumADLb = SumADLb + ADL(i) * (ADL_end(i) - ADL_start(i)) * (ADL_start(i) + (ADL_end(i) - ADL_start(i)) / 2)         'Mom acts right to left
                Next

                ReactionA = SumADLa / Fire.FibreSpan
                ReactionB = SumADLb / Fire.FibreSpan

                For i = 1 To nseg
                    xl = Fire.FibreSpan * (i - 0.5) / nseg
                    ADL_mom = -ReactionA * xl
                    For j = 1 To numAD
                        If xl > ADL_start(j) And xl < ADL_end(j) Then
                            ADL_mom = ADL_mom + ADL(j) * (xl - ADL_start(j)) * (xl - ADL_start(j)) / 2
                        ElseIf xl > ADL_end(j) Then
                            ADL_mom = ADL_mom + ADL(j) * (ADL_end(j) - ADL_start(j)) * (xl - ADL_end(j) + (ADL_end(j) - ADL_start(j)) / 2)
                        End If
                    Next
                    Fire.mom(i) += ADL_mom
                Next i

                ReactA_Tot = ReactA_Tot + ReactionA
                ReactB_Tot = ReactB_Tot + ReactionB
            End If

            '**************************************************************************
            'These are the initial applied moment results

            bjh = Fire.mom(segS)

            For i = 1 To nseg
                xl = Fire.FibreSpan * (i - 0.5) / nseg                  'location based on pw length
            Next i

            ' The deflection limit uses half the span, (L/2)^2/(400h); ssdesign uses the full
            ' span.
            Defl_limit = (Fire.FibreSpan / 2) ^ 2 / (400 * Slab.h)      'Max deflection criteria (mm)

            '*****************************************************************************
            'Get largest moment value for finding the Phi that converges
            limit_span_depth_ratio = DataPts

            fscp = Mom_Res(limit_span_depth_ratio)
            fscr = Phi(limit_span_depth_ratio)              'initiate the solving algorithm from the last code point
            fscz = eav(limit_span_depth_ratio)
            '**************************************************************************
            'Find initial P_cen

            xl = Fire.FibreSpan * (segS - 0.5) / nseg
            ' ff1 = (L - x_s)/L is the share of P_cen taken off the left end reaction, where x_s
            ' is the midpoint of the support node.
            ff1 = (Fire.FibreSpan - xl) / Fire.FibreSpan
            f04 = (fscp * 1000000.0# - Fire.mom(segS)) / (xl * ff1)

            '**************************************************************************
            'Find limits
            Limtval = 0.99
            ' Search bounds for P_cen. The upper bound uses 99% of the most positive resistance
            ' and the lower bound 98.5% of the most negative; each has the support self-weight
            ' moment taken off and is multiplied by 4/L. The lower bound is floored at 0, and the
            ' first step is a twentieth of the range, or LimtM/100 if that would be negative.
            LimtM = (Max_mom * Limtval - bjh) * 4 / Fire.FibreSpan
            PcenLim = LimtM
            Limtval = 0.985
            Limttemp = Min_mom
            PcenLimS = (Limttemp * Limtval - bjh) * 4 / Fire.FibreSpan
            If PcenLimS < 0 Then PcenLimS = 0
            Ld1 = PcenLimS
            Step_ctr = (LimtM - PcenLimS) / 20

            '**************************************************************************
            'Iterate until complete or out of bounds
            Counter = Counter + 1
            Check3 = -1.0E+27                        'keeps track of the maximum response
            Check33 = -1
            If Step_ctr < 0 Then Step_ctr = LimtM / 100
            found = 0
            High_Rot = False
            Pass = False
            LastStep = False
            P_cen = PcenLimS
            ForcePass = False
            First_Pass = True
            lastR = False
            ' Main search loop, limited to 10000 passes. Outside high-rotation mode, P_cen rises
            ' by Step_ctr each pass until a bracket is found. In high-rotation mode FindPhi rises
            ' by FindPhi_inc, and Support_moment derives P_cen from the support moment at that
            ' curvature.
            Do

                Check33 = Check33 + 1

                ' After 50 passes the force jumps to LimtM and the search switches to
                ' high-rotation mode.
                If Check33 > 50 Then
                    If P_cen < LimtM And Not High_Rot And Not LastStep Then
                        P_cen = LimtM
                        LastStep = True
                        found = 0
                        High_Rot = True
                    End If
                End If

                If Check33 > 10000 Then             'Counter to check if number of cycle exceeded. Exit While Loop.
                    msg = "Error"
                    Exit Do
                End If

                If found = 0 And Not High_Rot Then
                    P_cen = P_cen + Step_ctr
                ElseIf found = 0 And High_Rot Then
                    FindPhi = FindPhi + FindPhi_inc
                    Call Support_moment()           'Find the moment capacity.
                End If

                ' Past the upper bound: on the last step this switches to high rotation, starting
                ' from the curvature at peak positive resistance. Otherwise a sagging failure ends
                ' the search, or P_cen is set to PcenLim for one last step.
                If P_cen > LimtM And Not High_Rot And LastStep And found = 0 Then
                    High_Rot = True
                    FindPhi = Phi_Max_mom
                    Call Support_moment()
                ElseIf P_cen > LimtM And Not LastStep Then
                    If SagFail Then
                        Pass = False
                        msg = "Sag Failure"
                        Exit Do
                    End If
                    LastStep = True
                    P_cen = PcenLim
                End If

                '**************************************************************************
                'Get primary bending moment results

                For i = 1 To nseg
                    ' Adds the moment of the support force. Left of the support it is P*ff1*x; to
                    ' the right, P*(x - x_s) is taken off. This gives a triangle that peaks at the
                    ' support and is zero at both ends.
                    xl = Fire.FibreSpan * (i - 0.5) / nseg
                    If i > segS Then
                        Fire.Adj_mom(i) = Fire.mom(i) + (P_cen * ff1 * xl - P_cen * (xl - (segS - 0.5) * Fire.FibreSpan / nseg))
                    Else
                        Fire.Adj_mom(i) = Fire.mom(i) + (P_cen * ff1 * xl)
                    End If
                Next i

                ' find_rots turns each Adj_mom into a curvature, strain and deck force, and sets
                ' NoSolution, SagFail or HogFail when the curve cannot carry the moment.
                Call find_rots()                                                'find  rotations

                'Find the increments in rotation
                For i = 1 To nseg
                    ' Segment lengths grow by the mean strain eavv, so each segment becomes an arc
                    ' of length L/49*(1 + eavv) turned through Fire.curv.
                    Ln(i) = Fire.FibreSpan / nseg * (1 + Fire.eavv(i))
                Next i

                'Use rotation and increment to find deflection of curve
                AngleTotal = 0
                smacamy = 0
                smacamx = 0

                'Find deflection based on moment diagram
                If Not NoSolution Then
                    For i = 1 To nseg                                           ' Defln values
                        Cur_rad = Fire.curv(i)
                        ' Each segment is a circular arc of radius Ln/curv. Its end point is added
                        ' to the running x (smacamx) and y (smacamy), and Defln records the
                        ' coordinate at mid-arc.
                        fnnd2 = Ln(i) / Cur_rad                                 'Based on the radius of curvature of the current section, calculate the displacement
                        Defln(i) = smacamx + fnnd2 * (Math.Cos(AngleTotal + Cur_rad / 2) - Math.Cos(AngleTotal))
                        smacamy = smacamy + fnnd2 * (Math.Sin(AngleTotal + Cur_rad) - Math.Sin(AngleTotal))
                        smacamx = smacamx + fnnd2 * (Math.Cos(AngleTotal + Cur_rad) - Math.Cos(AngleTotal))
                        AngleTotal = AngleTotal + Cur_rad
                    Next i
                    'Now move the deflection curve in the correct position
                    For i = 1 To nseg
                        ' Subtracts the straight line through the end points, so deflection is
                        ' measured from the chord between the outer supports.
                        Defln(i) = -1 * (Defln(i) - smacamx * (i - 0.5) / nseg)
                    Next i

                    For i = 1 To nseg
                        If i <= segS Then
                            ' ADefl is measured relative to the line through the ends and the
                            ' support node, so it is zero at segS. Defl_max keeps the largest
                            ' value.
                            Fire.ADefl(i) = Defln(i) - Defln(segS) * (i / segS)
                        Else
                            Fire.ADefl(i) = Defln(i) - Defln(segS) * ((segS - Math.Abs(i - segS)) / segS)
                        End If
                        If Fire.ADefl(i) > Defl_max Then Defl_max = Fire.ADefl(i)
                    Next
                End If
                ' A support deflection below -10 on the very first pass ends the search without a
                ' pass.
                If Defln(segS) < -10 And First_Pass Then
                    Pass = False
                    Exit Do
                End If

                First_Pass = False                           'only on the first pass
                Limits = False

                ' After a bracket has been found (found = 1), a support deflection within plus or
                ' minus 10 ends the search as passed. Outside that band, P_cen (or FindPhi in
                ' high-rotation mode) is moved by one step and the search resumes.
                If found = 1 And Not NoSolution Then
                    If Not High_Rot Then
                        If Defln(segS) > 10 Then
                            found = 0
                            P_cen = P_cen + Step_ctr
                            Limits = True
                        ElseIf Defln(segS) < -10 Then
                            found = 0
                            Limits = True
                            P_cen = P_cen - Step_ctr
                        Else
                            Pass = True
                            Exit Do
                        End If
                    ElseIf High_Rot Then
                        If Defln(segS) > 10 Then
                            FindPhi = FindPhi + FindPhi_inc / 5
                            Limits = True
                            Call Support_moment()

                        ElseIf Defln(segS) < -10 Then
                            found = 0
                            Limits = True
                            If MaxRot Then
                                FindPhi = FindPhi - FindPhi_inc
                            Else
                                FindPhi = FindPhi - FindPhi_inc / 5
                            End If
                            Call Support_moment()
                        Else
                            Pass = True
                            Exit Do
                        End If
                    End If
                End If

                ' Pass is cleared at the bottom of each pass, so a true value survives only when
                ' the loop exits before that line.
                If Not SagFail And Not HogFail And Not Pass Then
                    Pass = True
                End If

                If Not Pass And High_Rot And SagFail Then
                    msg = "Failed"
                    Exit Do
                End If

                ' Once the support deflection drops below 1, the sign change is bracketed, and a
                ' secant step between the previous and current points estimates the zero: P =
                ' (P*Dprev - Pprev*D)/(Dprev - D). Example: Pprev = 1000 with Dprev = 5, and P =
                ' 2000 with D = -3, give 13000/8 = 1625. Step_ctr becomes a tenth of the last
                ' change, at least 50.
                If Defln(segS) < 1 And Not NoSolution And Not Limits Then
                    If Not High_Rot Then
                        Step_ctr = Math.Abs(P_cen - P_cen_prev) / 10
                        If (Step_ctr < 50) Then Step_ctr = 50   'So it wont get stuck
                        P_cen = (P_cen * Def_prev - P_cen_prev * Defln(segS)) / (Def_prev - Defln(segS))
                        found = 1
                    Else
                        FindPhi = (FindPhi * Def_prev - FindPhi_prev * Defln(segS)) / (Def_prev - Defln(segS))
                        found = 1
                        Call Support_moment()
                    End If
                ElseIf Not NoSolution And Not Limits Then
                    ' Otherwise the current deflection and P_cen (or FindPhi) are kept as the
                    ' previous point for the next secant step.
                    Def_prev = Defln(segS)

                    If Not High_Rot Then
                        P_cen_prev = P_cen
                        FindPhi_prev = Fire.Rotation(segS)
                    Else
                        FindPhi_prev = FindPhi
                    End If
                End If

                ' In high-rotation mode, reaching the end of the curvature data (MaxRot) without a
                ' bracket ends the search.
                If High_Rot And MaxRot And found = 0 Then
                    Exit Do
                End If

                Pass = False

            Loop

            j = 0
            ' Output sample points: i = 1, 4, 7, 10 and 13 fill records 1 to 5. Record 1 is the
            ' origin, and i = 13 reads segment 12.
            For i = 1 To 13 Step 3
                j = j + 1
                If i = 1 Then
                    Fire.xi(j) = 0
                    Fire.Mi(j) = 0
                    Fire.di(j) = 0
                ElseIf i = 13 Then
                    xl = Fire.FibreSpan * (11.5 / nseg)
                    Fire.xi(j) = xl / 1000
                    Fire.Mi(j) = Fire.Adj_mom(12) / 1000000
                    Fire.di(j) = Fire.ADefl(12)
                Else
                    xl = Fire.FibreSpan * ((i - 0.5) / nseg)
                    Fire.xi(j) = xl / 1000
                    Fire.Mi(j) = Fire.Adj_mom(i) / 1000000
                    Fire.di(j) = Fire.ADefl(i)
                End If
            Next i

            ' Further records every third segment from 13 up to the support, with record 10 forced
            ' to segS. With segS = 25 this gives segments 13, 16, 19, 22 and 25 for records 6 to
            ' 10.
            For FB = 13 To segS Step 3
                j = j + 1
                If j = 10 Then FB = segS
                xl = Fire.FibreSpan * ((FB - 0.5) / nseg)
                Fire.xi(j) = xl / 1000
                Fire.Mi(j) = Fire.Adj_mom(FB) / 1000000
                Fire.di(j) = Fire.ADefl(FB)
            Next FB

            ' Support reaction in kN from P_cen in N. Each end reaction is half the self weight
            ' less its share of P_cen, plus any load reactions.
            Fire.Ri(2) = P_cen / 1000

            If numAD = 0 And numPtL = 0 Then
                Sum_moment = SLW * Fire.FibreSpan / 2
                Fire.Ri(1) = (Sum_moment - ff1 * P_cen) / 1000
                Fire.Ri(3) = (Sum_moment - (1 - ff1) * P_cen) / 1000
            Else
                Sum_moment = SLW * Fire.FibreSpan / 2
                Fire.Ri(1) = (ReactA_Tot + Sum_moment - ff1 * P_cen) / 1000
                Fire.Ri(3) = (ReactB_Tot + Sum_moment - (1 - ff1) * P_cen) / 1000
            End If

            Max_App_Mom = 0
            For j = 1 To segS
                ' Finds the most negative adjusted moment up to the support and its segment.
                If Fire.Adj_mom(j) < Max_App_Mom Then
                    Max_App_Mom = Fire.Adj_mom(j)
                    Max_Stat = j
                End If
            Next j

            '**************************************************************************
            'Find the bond strength

            If Pass Then
                OutputBendingDeflectionTable = True
                FForce_Max = 0
                ' Bond stress per segment: deck force over Deck.Ap/Deck.t times the bond length.
                ' When Single_Span is false, that length is the distance to the nearer of the end
                ' and the middle of the span in the segment's half. A zero length gives zero
                ' stress, and the segment with the largest deck force sets BLen_Max and Bond_Stat.
                For i = 1 To nseg
                    xl = Fire.FibreSpan * ((i - 0.5) / nseg)
                    If Not Single_Span Then
                        If xl < Fire.FibreSpan / 2 Then
                            bond_len = modUTIL.MIN(xl, Fire.FibreSpan / 2 - xl)
                        ElseIf xl >= Fire.FibreSpan / 2 Then
                            bond_len = modUTIL.MIN(Fire.FibreSpan - xl, xl - Fire.FibreSpan / 2)
                        End If
                    End If

                    If bond_len <> 0 Then
                        Fire.FBond(i) = (Fire.Force(i) * 1000 / (Deck.Ap / Deck.t * bond_len))
                    Else
                        Fire.FBond(i) = 0
                    End If

                    If Fire.Force(i) > FForce_Max Then
                        FForce_Max = Fire.Force(i)
                        BLen_Max = bond_len
                        Bond_Stat = i
                    End If

                Next i

                Counter = Counter + 2
                Counter = Counter + 1
                tbl_cycl = segS + 1
                xl = Fire.FibreSpan * ((tbl_cycl - 0.5) / nseg)
            Else
                OutputBendingDeflectionTable = False
            End If

            '**************************************************************************
            'Report data back

            FibreMaxSupMom = Fire.Adj_mom(segS) / 1000000
            ' Reported results in kNm and m: the moment at segS and the most negative moment with
            ' its position. Deck force and applied bond stress are reported only when some segment
            ' has set Bond_Stat.
            FibreMaxSpanLoc = Fire.FibreSpan * ((Max_Stat - 0.5) / nseg) / 1000
            FibreMaxSpanMom = Fire.Adj_mom(Max_Stat) / 1000000
            If Bond_Stat > 0 Then
                FibreForceinSteelDeck = Fire.Force(Bond_Stat)
                FibreAppliedShear = Fire.FBond(Bond_Stat)
            End If
            FibreShearBondCapacity = FBond_Lim
            FibreBondUnityFactor = Fire.UF_bond

        End If

    End Sub


    ''' <summary>
    ''' Rescales the deck part of each resistance point to the actual deck yield. The lever arm LA =
    ''' DMom/DeckForce is kept, the deck force is multiplied by Deck.py/Deck.FibreDataRefYield, and
    ''' the new deck moment replaces the old one inside the total. Example: DeckForce 100, DMom 5,
    ''' ratio 0.8 and Mom_Res 12 give LA 0.05, a new deck moment of 4 and Mod_Mom = 12 - 5 + 4 = 11.
    ''' Points with zero deck force are copied unchanged, and Mom_Res is overwritten at the end.
    ''' </summary>
    Public Sub Modify_MRCurve()
        For i As Integer = 1 To DataPts
            If DeckForce(i) <> 0 Then
                LA(i) = DMom(i) / DeckForce(i)
                Mod_DForce(i) = DeckForce(i) / Deck.FibreDataRefYield * Deck.py
                Mod_DMom(i) = Mod_DForce(i) * LA(i)
                Mod_DMom(i) = Mod_DForce(i) * LA(i)
                If Mom_Res(i) < 0 Then
                    sign = -1
                    'Note: sign could be != 1 (or -1). It could equal zero!
                    '      For instance, when Mom_Res = 0
                ElseIf Mom_Res(i) > 0 Then
                    sign = 1
                End If
                Mod_Mom(i) = sign * (Math.Abs(Mom_Res(i)) - Math.Abs(DMom(i))) + Mod_DMom(i)
            Else
                Mod_Mom(i) = Mom_Res(i)
            End If
        Next i
        For i As Integer = 1 To DataPts
            Mom_Res(i) = Mod_Mom(i)
        Next i
    End Sub

    ''' <summary>
    ''' Finds the support moment for curvature FindPhi. It walks down from the last point to the
    ''' first index whose Phi is below FindPhi, then interpolates between that point (an) and the
    ''' one above (bn). If the last point is already below, MaxRot is set and the last point's
    ''' values are used; reaching index 1 sets NoSolution. bn is read only after at least one step,
    ''' when it holds an + 1. P_cen is then recomputed as (M*1e6 - self-weight moment)/x_s*2.
    ''' </summary>
    Public Sub Support_moment()

        Dim bn, an As Single
        Dim Eav1, Mom_res1, eav1a, Eav2, Mom_res2, eav2a As Single

        NoSolution = False
        MaxRot = False
        an = DataPts
        Do
            If an = 1 Then
                NoSolution = True
                Exit Do
            End If

            If Phi(an) < FindPhi Then               'Interpolate moment at slab center for the current section ratio (FindPhi)
                If an = DataPts And Phi(an) <= FindPhi Then
                    MaxRot = True
                End If
                Exit Do
            End If
            bn = an
            an = an - 1
        Loop

        If Not NoSolution And Not MaxRot Then
            Eav1 = Phi(bn)
            Mom_res1 = Mom_Res(bn)
            eav1a = eav(bn)
            Eav2 = Phi(an)
            Mom_res2 = Mom_Res(an)
            eav2a = eav(an)
            ' Linear interpolation with the signs folded in: M = M1 + (M2 - M1)*(FindPhi -
            ' Phi1)/(Phi2 - Phi1). curv is the segment rotation FindPhi*L/49.
            Fire.Moment(segS) = Mom_res1 - (Mom_res2 - Mom_res1) * ((FindPhi - Eav1) / (Eav1 - Eav2))
            Fire.Rotation(segS) = FindPhi
            Fire.eavv(segS) = eav1a - (eav2a - eav1a) * ((FindPhi - Eav1) / (Eav1 - Eav2))
            Fire.curv(segS) = (FindPhi * Fire.FibreSpan) / nseg
        End If

        If MaxRot Then
            Fire.Rotation(segS) = Phi(an)
            Fire.Moment(segS) = Mom_Res(an)
            Fire.eavv(segS) = eav(an)
            Fire.curv(segS) = (Fire.Rotation(segS) * Fire.FibreSpan) / nseg
        End If

        xl = Fire.FibreSpan * (segS - 0.5) / nseg                   'Calculate P_cen based on maximum support hogging moment demand
        P_cen = (Fire.Moment(segS) * 1000000.0# - Fire.mom(segS)) / xl * 2

    End Sub

    ''' <summary>
    ''' Simple-span version of the analysis. It sets Fire.FibreSpan to Span1, builds the same
    ''' self-weight, point and distributed moments with no support force, converts them to
    ''' curvatures with find_rots, and integrates a chord-corrected deflection. Pass and msg follow
    ''' SagFail only.
    ''' </summary>
    Public Sub ssdesign(ByRef rw_out As Long)
        Dim i As Integer
        Dim j As Integer
        Dim seg As Single
        Dim SLW As Single
        Dim bjh As Single
        Dim Check33 As Single
        Dim ForcePass As Boolean
        Dim AngleTotal, smacamy, smacamx, Cur_rad, fnnd2 As Single
        Dim Sum_moment As Single

        'Reset some variables.
        Fire.FibreSpan = Fire.Span1
        SLW = Fire.SLW + FIL

        ' The middle segment, Int(49/2 + 1) = 25, is the point reported as the moment at segS.
        segS = Int(nseg / 2 + 1)
        'Initial sagging moment from SLW
        For seg = 1 To nseg
            xl = Fire.FibreSpan * (seg - 0.5) / nseg                  'location based on pw length
            Fire.mom(seg) = -SLW * xl * (Fire.FibreSpan - xl) / 2         'positive moment
        Next seg
        '**************************************************************************
        ' Add effect of PCL to moments along beam

        If numPtL > 0 Then
            SumPtLa = 0
            SumPtLb = 0

            For i = 1 To numPtL
                SumPtLa = SumPtLa + PtL(i) * (Fire.FibreSpan - locPtL(i)) 'Mom acts left to right
                SumPtLb = SumPtLb + PtL(i) * locPtL(i)                   'Mom acts right to left
            Next

            ReactionA = SumPtLa / Fire.FibreSpan                                   'Find reaction at left end of pw span, ReactionA
            ReactionB = SumPtLb / Fire.FibreSpan                                   'Find reaction at right end of pw span, ReactionB

            For seg = 1 To nseg                                                    'Increment down the span
                xl = Fire.FibreSpan * (seg - 0.5) / nseg
                PtL_mom = -ReactionA * xl                                            'Find the moment area to left of xl
                For j = 1 To numPtL                     'For partial concrete load effects, check if current step is within load extents
                    If xl > locPtL(j) Then
                        PtL_mom = PtL_mom + PtL(j) * (xl - locPtL(j))          'find moment towards right of load point
                    End If
                Next
                Fire.mom(seg) += PtL_mom
            Next seg

            ReactA_Tot = ReactA_Tot + ReactionA                                    'Add max reaction to total reaction
            ReactB_Tot = ReactB_Tot + ReactionB

        End If

        '**************************************************************************
        'Add moments from distributed loading
        If numAD > 0 Then
            SumADLa = 0
            SumADLb = 0

            For i = 1 To numAD
                SumADLa = SumADLa + ADL(i) * (ADL_end(i) - ADL_start(i)) * (Fire.FibreSpan - (ADL_start(i) + (ADL_end(i) - ADL_start(i)) / 2)) 'Mom acts left to right
                SumADLb = SumADLb + ADL(i) * (ADL_end(i) - ADL_start(i)) * (ADL_start(i) + (ADL_end(i) - ADL_start(i)) / 2)         'Mom acts right to left
            Next

            ReactionA = SumADLa / Fire.FibreSpan
            ReactionB = SumADLb / Fire.FibreSpan
            For seg = 1 To nseg
                xl = Fire.FibreSpan * (seg - 0.5) / nseg
                ADL_mom = -ReactionA * xl                                            'Find the moment area to left of xl
                For j = 1 To numAD
                    If xl > ADL_start(j) And xl < ADL_end(j) Then
                        ADL_mom = ADL_mom + ADL(j) * (xl - ADL_start(j)) * (xl - ADL_start(j)) / 2
                    ElseIf xl > ADL_end(j) Then
                        ADL_mom = ADL_mom + ADL(j) * (ADL_end(j) - ADL_start(j)) * (xl - ADL_end(j) + (ADL_end(j) - ADL_start(j)) / 2)
                    End If
                Next
                Fire.mom(seg) += ADL_mom
            Next seg

            ReactA_Tot = ReactA_Tot + ReactionA                                    'Add max reaction to total reaction
            ReactB_Tot = ReactB_Tot + ReactionB
        End If

        '**************************************************************************
        'These are the initial applied moment results

        bjh = Fire.mom(segS)

        i = nseg
        xl = Fire.FibreSpan * (i - 0.5) / nseg

        ' Full-span deflection limit L^2/(400h); a 4000 span with depth 130 gives 16e6/52000,
        ' about 308.
        Defl_limit = (Fire.FibreSpan ^ 2 / (400 * Slab.h))      'Max deflection criteria (mm)

        Check33 = -1.0E+27                        'keeps track of the maximum response

        found = 0
        High_Rot = False
        LastStep = False
        P_cen = 0
        ForcePass = False
        First_Pass = True
        lastR = False
        ' There is no support force here, so the adjusted moment equals the applied one.
        For i = 1 To nseg
            xl = Fire.FibreSpan * (i - 0.5) / nseg
            Fire.Adj_mom(i) = Fire.mom(i)
        Next i

        '  Find the Moment Resistance for Area around support for Hogging and full for Sagging
        Call find_rots()                                                'find  rotations

        For i = 1 To nseg
            ' find the increments in rotation
            Ln(i) = Fire.FibreSpan / nseg * (1 + Fire.eavv(i))
        Next i

        AngleTotal = 0
        smacamy = 0
        smacamx = 0

        ' Same arc integration and chord correction as in ABF. ADefl is left untouched when
        ' find_rots reports no solution.
        If Not NoSolution Then
            For seg = 1 To nseg                                           ' Defln values
                Cur_rad = Fire.curv(seg)
                fnnd2 = Ln(seg) / Cur_rad                                 'Based on the radius of curvature of the current section, calculate the displacement
                Defln(seg) = smacamx + fnnd2 * (Math.Cos(AngleTotal + Cur_rad / 2) - Math.Cos(AngleTotal))
                smacamy = smacamy + fnnd2 * (Math.Sin(AngleTotal + Cur_rad) - Math.Sin(AngleTotal))
                smacamx = smacamx + fnnd2 * (Math.Cos(AngleTotal + Cur_rad) - Math.Cos(AngleTotal))
                AngleTotal = AngleTotal + Cur_rad
            Next seg
            For seg = 1 To nseg
                Fire.ADefl(seg) = -1 * (Defln(seg) - smacamx * (seg - 0.5) / nseg)
            Next seg
        End If
        If SagFail = True Then
            Pass = False
            msg = "Sag Failure"
        End If

        If SagFail = False Then
            Pass = True
            msg = "Solution found"
        End If

        j = 0
        ' Output records: i = 1, 7, 13, 19 and 25 give records 1 to 5, with record 1 the origin.
        ' Segments 25, 31, 37, 43 and 49 then give records 6 to 10, and 49 is written as a zero
        ' end record. Segment 25 appears in both record 5 and record 6.
        For i = 1 To 25 Step 6
            j = j + 1
            If i = 1 Then
                Fire.xi(j) = 0                                                  'starting record for plotting
                Fire.Mi(j) = 0
                Fire.di(j) = 0
            Else
                xl = Fire.FibreSpan * ((i - 0.5) / nseg)
                Fire.xi(j) = xl / 1000
                Fire.Mi(j) = Fire.Adj_mom(i) / 1000000
                Fire.di(j) = Fire.ADefl(i)
            End If
        Next i

        For seg = 25 To nseg Step 6
            j = j + 1
            If seg = nseg Then
                Fire.xi(j) = 0
                Fire.Mi(j) = 0
                Fire.di(j) = 0
            Else
                xl = Fire.FibreSpan * ((seg - 0.5) / nseg)
                Fire.xi(j) = xl / 1000
                Fire.Mi(j) = Fire.Adj_mom(seg) / 1000000
                Fire.di(j) = Fire.ADefl(seg)
            End If
        Next seg

        ' Each end reaction is half the self weight, plus the point and distributed load reactions
        ' accumulated in ReactA_Tot and ReactB_Tot.
        If numAD = 0 And numPtL = 0 Then                                 'Reactions are sum of the weight plus the support load.
            Sum_moment = SLW * Fire.FibreSpan / 2
            Fire.Ri(1) = Sum_moment / 1000
            Fire.Ri(3) = Sum_moment / 1000
        Else
            Sum_moment = SLW * Fire.FibreSpan / 2
            Fire.Ri(1) = (ReactA_Tot + Sum_moment) / 1000
            Fire.Ri(3) = (ReactB_Tot + Sum_moment) / 1000
        End If

        If Pass Then

            FForce_Max = 0
            For seg = 1 To nseg
                xl = Fire.FibreSpan * ((seg - 0.5) / nseg)              'length as proportion of width
                ' The bond length is the distance to the nearer end of the single span.
                bond_len = modUTIL.MIN(xl, Fire.FibreSpan - xl)              'lesser dist to support A or B

                If bond_len <> 0 Then
                    Fire.FBond(seg) = (Fire.Force(seg) * 1000 / (Deck.Ap / Deck.t * bond_len))
                Else
                    Fire.FBond(seg) = 0
                End If

                If Fire.Force(seg) > FForce_Max Then
                    FForce_Max = Fire.Force(seg)
                    BLen_Max = bond_len
                    Bond_Stat = seg
                End If
            Next seg

            ' The most negative moment up to midspan and its segment are found only when the check
            ' passed; otherwise Max_Stat keeps its earlier value.
            Max_App_Mom = 0
            For j = 1 To segS
                If Fire.Adj_mom(j) < Max_App_Mom Then
                    Max_App_Mom = Fire.Adj_mom(j)
                    Max_Stat = j
                End If
            Next j
        End If

        '**************************************************************************
        'Report data back

        FibreMaxSupMom = Fire.Adj_mom(segS) / 1000000
        FibreMaxSpanLoc = Fire.FibreSpan * ((Max_Stat - 0.5) / nseg) / 1000
        FibreMaxSpanMom = Fire.Adj_mom(Max_Stat) / 1000000

    End Sub

    ''' <summary>
    ''' For each segment, finds where its applied moment in kNm meets the moment-curvature curve,
    ''' and interpolates curvature, mean strain, moment and deck force there. Every search starts at
    ''' the sign-change index rw_pos(1). If the curve there is below the demand, the search climbs
    ''' until the curve exceeds it, and running past DataPts is a hogging failure. Otherwise it
    ''' descends until the curve drops below it, and reaching index 1 is a sagging failure. Any
    ''' failure returns at once with NoSolution set, leaving later segments unchanged.
    ''' </summary>
    Public Sub find_rots()
        Dim phirot, Mineav, JMin As Single
        Dim lastpi As Single
        Dim Eav1, Mom_res1, eav1a, DeckForce_top As Single
        Dim Eav2, Mom_res2, eav2a, DeckForce_bottom As Single
        Dim i As Single

        NoSolution = False
        HogFail = False
        SagFail = False
        Dim close_to_zero As Boolean = False
        For i = 1 To nseg
            ' find where the moment from the applied load diagram cross the moment resistance curve
            Mineav = Fire.Adj_mom(i) / 1000000

            JMin = rw_pos(1)
            If Mom_Res(rw_pos(1)) < Mineav Then
                ' If the zero moment Mom_Res is below the moments from the BM_diagram then...
                Do
                    If JMin > DataPts Then
                        NoSolution = True
                        HogFail = True
                        Return
                    End If
                    If close_to_zero = False Then
                        If Mom_Res(JMin) > Mineav Then Exit Do
                    End If
                    lastpi = JMin              'the last value where the moment resistance was positive
                    JMin = JMin + 1       'check next one

                Loop
            Else
                Do
                    ' If the zero moment Mom_Res is above the moments from the BM_diagram then...
                    If Mom_Res(JMin) < Mineav Then Exit Do
                    If JMin = 1 Then
                        NoSolution = True
                        SagFail = True
                        Return
                    End If
                    lastpi = JMin              'the last value where the moment resistance was positive
                    JMin = JMin - 1       'check next one
                Loop
            End If
            If NoSolution Or SagFail Then
                Return
            End If
            ' lastpi and JMin bracket the demand. The support segment segS is skipped here and
            ' filled below only outside high-rotation mode, because in that mode Support_moment
            ' has already set it from FindPhi.
            If Not close_to_zero And i <> segS Then
                Eav1 = Phi(lastpi)      'we know Jmin is the location where the load 'crossed' the moment
                Mom_res1 = Mom_Res(lastpi)    ' resistance. lastpi is the last place where the Mom Res
                eav1a = eav(lastpi)     ' was less than the load. at this point, 'run' = Eav2-Eav1
                DeckForce_top = DeckForce(lastpi)
                Eav2 = Phi(JMin)         ' Mom_Res2, Mom_Res1, and Eav1 are in the 'kn' area, so
                Mom_res2 = Mom_Res(JMin)      ' the 'rise' = Mom_Res2-Mom_Res1, the 'run' = Eav2-Eav1
                eav2a = eav(JMin)       ' and the rise/run gives the slope at this point.
                DeckForce_bottom = DeckForce(JMin)

                ' Example: Mom_Res 10 at Phi 0.001 and 20 at 0.002, with a demand of 15, give a
                ' fraction of 0.5 and Phi 0.0015. curv is then that curvature times the segment
                ' length L/49.
                phirot = Eav1 - (Eav2 - Eav1) * ((Mineav - Mom_res1) / (Mom_res1 - Mom_res2))
                Fire.Moment(i) = Mom_res1 - (Mom_res2 - Mom_res1) * ((Mineav - Mom_res1) / (Mom_res1 - Mom_res2))
                Fire.Rotation(i) = phirot
                Fire.eavv(i) = eav1a - (eav2a - eav1a) * (Mineav - Mom_res1) / (Mom_res1 - Mom_res2)
                Fire.curv(i) = phirot * Fire.FibreSpan / nseg
                Fire.Force(i) = DeckForce_top - (DeckForce_bottom - DeckForce_top) * ((Mineav - Mom_res1) / (Mom_res1 - Mom_res2))
            End If

            If High_Rot = False And i = segS Then                       'Assign the rotation by interpolation
                Eav1 = Phi(lastpi)
                Mom_res1 = Mom_Res(lastpi)
                eav1a = eav(lastpi)
                DeckForce_top = DeckForce(lastpi)
                Eav2 = Phi(JMin)
                Mom_res2 = Mom_Res(JMin)
                eav2a = eav(JMin)
                DeckForce_bottom = DeckForce(JMin)
                Fire.Moment(i) = Mom_res1 - (Mom_res2 - Mom_res1) * ((Mineav - Mom_res1) / (Mom_res1 - Mom_res2))
                phirot = Eav1 - (Eav2 - Eav1) * ((Mineav - Mom_res1) / (Mom_res1 - Mom_res2))
                Fire.Rotation(i) = phirot
                Fire.eavv(i) = eav1a - (eav2a - eav1a) * (Mineav - Mom_res1) / (Mom_res1 - Mom_res2)
                Fire.curv(i) = phirot * Fire.FibreSpan / nseg
                Fire.Force(i) = DeckForce_top - (DeckForce_bottom - DeckForce_top) * ((Mineav - Mom_res1) / (Mom_res1 - Mom_res2))
            End If
            close_to_zero = False
        Next i
    End Sub
End Module
