Option Strict Off
Option Explicit On

''' <summary>
''' Normal (composite) stage of the slab: the elastic composite inertias (ElasPro), the
''' normal-stage forces, the resistances and unity factors to BS 5950-4 or EN 1994-1-1
''' (bending, shear bond / longitudinal shear, vertical shear, punching), the serviceability
''' checks, and the Eurocode results records that CalcGraphics reads.
''' </summary>
Partial Module modANAL

#Region "ELASTIC SECTION PROPERTIES"

    ''' <summary>
    ''' Elastic second moments of area of the composite section in mm4/m, in deck-steel units.
    ''' I1 is the uncracked section (concrete in the ribs included), I2 the cracked section
    ''' (concrete in tension ignored). Mode 1 uses the modular ratio Slab.alpha (the mean of
    ''' short- and long-term values), mode 2 the short-term (dynamic) ratio, mode 3 the
    ''' long-term ratio. The short- and long-term ratios keep the proportions of BS 5950-3.1
    ''' (normal weight 6 / 10 / 18, lightweight 10 / 15 / 25).
    ''' </summary>
    Public Sub ElasPro(ByRef I1 As Single, ByRef I2 As Single, ByVal mode As Integer)
        Dim alpha As Double = Slab.alpha
        If mode = 2 Then
            alpha = alpha * IIf(Slab.type = 0, 0.6, 10 / 15)
        ElseIf mode = 3 Then
            alpha = alpha * IIf(Slab.type = 0, 1.8, 25 / 15)
        End If

        Dim b As Double = 1000
        Dim hp As Double = Deck.h
        Dim hc As Double = Slab.h - Deck.h
        Dim dp As Double = Slab.h - Deck.yp
        Dim Ap As Double = Deck.Ap
        Dim As_bar As Double = NS_BarAreaPerM()
        Dim d_bar As Double = Slab.h - Bar.yr
        Dim br As Double = NS_RibWidth() * 1000 / Deck.st

        'uncracked: slab above the ribs, concrete ribs, decking and bars about the top fibre
        Dim A_c As Double = b * hc / alpha
        Dim A_r As Double = br * hp / alpha
        Dim xu As Double = (A_c * hc / 2 + A_r * (hc + hp / 2) + Ap * dp + As_bar * d_bar) / (A_c + A_r + Ap + As_bar)
        Dim Iu As Double = b * hc ^ 3 / (12 * alpha) + A_c * (xu - hc / 2) ^ 2 _
                           + br * hp ^ 3 / (12 * alpha) + A_r * (hc + hp / 2 - xu) ^ 2 _
                           + Ap * (dp - xu) ^ 2 + As_bar * (d_bar - xu) ^ 2 + Deck.Ix

        'cracked: b x^2 / (2 alpha) = Ap (dp - x) + As (d_bar - x)
        Dim qa As Double = b / (2 * alpha)
        Dim qb As Double = Ap + As_bar
        Dim qc As Double = Ap * dp + As_bar * d_bar
        Dim xc As Double = (-qb + Math.Sqrt(qb ^ 2 + 4 * qa * qc)) / (2 * qa)
        Dim Ic As Double = b * xc ^ 3 / (3 * alpha) + Ap * (dp - xc) ^ 2 + As_bar * (d_bar - xc) ^ 2 + Deck.Ix

        I1 = Iu
        I2 = Ic
    End Sub

    ''' <summary>Mean width of one concrete rib in mm (between the trough and the crest gap).</summary>
    Private Function NS_RibWidth() As Double
        Dim bR As Double = (Deck.wtr + (Deck.st - Deck.wcr)) / 2
        If bR <= 0 Then bR = Deck.st / 2
        Return bR
    End Function

    ''' <summary>Area of the bars in the ribs per metre width (one bar per rib), mm2/m.</summary>
    Private Function NS_BarAreaPerM() As Double
        If Bar.dia <= 0 Then Return 0
        If Bar.Apm > 0 Then Return Bar.Apm
        Return Math.PI * Bar.dia ^ 2 / 4 * 1000 / Deck.st
    End Function

#End Region

#Region "NORMAL STAGE"

    ''' <summary>
    ''' Normal stage of the composite slab: forces (calcNSForces), design values per code,
    ''' resistances and the unity factors ff, gg, hh and pp. Under the Eurocodes it also fills
    ''' NS.Map2_EC / NS.Va2_EC, rslt_pim, rslt_intermediate and the 0-based deflection arrays.
    ''' </summary>
    Public Sub chkNormalStage(ByRef FAIL As Boolean)
        On Error GoTo errorhandler
        Dim Msum(), Vsum(), Defisum(), DefAsum() As Single
        Dim np As Integer = nPoints

        ReDim NS.xi(np), NS.Mi(np), NS.Vi(np), NS.defii(np), NS.defAi(np), NS.defDi(np)
        'the prop reaction that is released onto the composite slab (the BS construction stage sets it)
        If curProject.icode = design_code.EC3_EC4 Then
            getPropForces((Deck.Prop + 1) * SpanType, Deck.Leff, lLoad.dlcW, lLoad.reinft, lLoad.dld, Deck.Prop, CS.def, CS.defP, CS.Vpr)
        End If
        calcNSForces(Msum, Vsum, Defisum, DefAsum)
        If NUMALL = 0 And NUMALR = 0 Then NS.Lv = Slab.Leff / 4

        If curProject.icode = design_code.BS5950 Then
            NS_BendingBS()
            NS_VerticalShearBS()
            NS_ShearBondBS()
        Else
            NS_DesignForcesEC()
            NS_VerticalShearEC()
            NS_ShearBondEC()
        End If
        NS_Punching()

        ufs.ff = NS.Map / NS.MrP
        If curProject.icode = design_code.EC3_EC4 Then ufs.ff = Math.Max(ufs.ff, NS_EC_ff)
        ufs.hh = NS.Va / NS.Vr
        If Deck.LongShearMeth = 1 Or curProject.icode = design_code.BS5950 Then
            ufs.gg = NS.Vas / NS.VS
        Else
            ufs.gg = 0
        End If

        ufs.ns = Math.Max(Math.Max(ufs.ff, ufs.hh), ufs.pp)
        If Deck.LongShearMeth = 1 And Not Single.IsNaN(ufs.gg) Then ufs.ns = Math.Max(ufs.ns, ufs.gg)
        Exit Sub
errorhandler:
        FAIL = True
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Sub chkNormalStage: Module: modANAL"
    End Sub

    ''' <summary>
    ''' Serviceability of the composite slab: imposed and total deflection (jj, kk) against
    ''' the span/ratio and absolute limits, and the natural frequency 18/sqrt(defD) (ll).
    ''' </summary>
    Public Sub chkServiceability()
        Dim def_total As Single

        ufs.jj = NS.def / Math.Min(Slab.Leff * 1000 / lLoad.idL, lLoad.idLA)
        def_total = NS.def + NS.defA
        If Deck.Prop <> 0 Then def_total = def_total + NS.defpr
        ufs.kk = def_total / Math.Min(Slab.Leff * 1000 / lLoad.tdL, lLoad.tdLA)
        ufs.ll = lLoad.NFL / (18 / Math.Sqrt(NS.defD))
        ufs.def = Math.Max(ufs.jj, ufs.kk)

        'SLS stresses in the deck under the wet construction loads, where calcDoubleEqual has not
        'set them: sagging of a deck span, hogging from the SLS support moment
        Dim y_max, sigma_ratio, w_sls, R As Single
        If CS.sigma_sag_sls = 0 And CS.sigma_hog_sls = 0 Then
            y_max = modUTIL.MAX(Deck.yp, Deck.h - Deck.yp)
            w_sls = lLoad.dld + lLoad.dlcW + lLoad.reinft
            If (Deck.Prop + 1) * SpanType = 1 Then
                CS.sigma_sag_sls = w_sls * Deck.Leff ^ 2 / 8 * 1000000.0 / (Deck.Ix / y_max)
            ElseIf CS.ManSLS <> 0 Then
                'end span with the SLS support moment: R = wL/2 - M/L, largest sagging moment R^2/2w
                R = w_sls * Deck.Leff / 2 - Math.Abs(CS.ManSLS) / Deck.Leff
                CS.sigma_sag_sls = R ^ 2 / (2 * w_sls) * 1000000.0 / (Deck.Ix / y_max)
            End If
            If CS.ManSLS <> 0 Then CS.sigma_hog_sls = Math.Abs(CS.ManSLS) * 1000000.0 / (Deck.Ixh / y_max)
            ufs.sls_sigma_hog = CS.sigma_hog_sls / Deck.py
            ufs.sls_sigma_sag = CS.sigma_sag_sls / Deck.py
            sigma_ratio = Math.Max(ufs.sls_sigma_hog, ufs.sls_sigma_sag)
            If ufs.cs < sigma_ratio Then ufs.cs = sigma_ratio
        End If
    End Sub

#End Region

#Region "BS 5950-4"

    ''' <summary>
    ''' Sagging moment resistance, BS 5950-4 6.3: concrete stress block 0.45 fcu, decking at py
    ''' on its effective area, bars at 0.87 fy, lever arm not above 0.95 of the depth to the
    ''' resultant tension.
    ''' </summary>
    Private Sub NS_BendingBS()
        Dim Ape As Double = IIf(Deck.Ape > 0, Deck.Ape, Deck.Ap)
        Dim Fdeck As Double = Ape * Deck.py
        Dim Fbar As Double = NS_BarAreaPerM() * 0.87 * Bar.py
        Dim hc As Double = Slab.h - Deck.h
        Dim ds As Double = (Fdeck * (Slab.h - Deck.yp) + Fbar * (Slab.h - Bar.yr)) / (Fdeck + Fbar)
        Dim dc As Double = (Fdeck + Fbar) / (0.45 * Slab.fcu * 1000)
        Dim Fcon As Double = Fdeck + Fbar
        If dc > hc Then
            dc = hc
            Fcon = 0.45 * Slab.fcu * 1000 * hc
        End If
        Dim z As Double = Math.Min(ds - dc / 2, 0.95 * ds)

        Deck.Fdeck = Fdeck / 1000
        Deck.Fbar = Fbar / 1000
        Deck.Fcon = Fcon / 1000
        Deck.dc = dc
        Deck.ds_M = ds
        Deck.z = z
        Deck.db = Slab.h - Bar.yr
        NS.M_bar = Fbar * z / 1000000.0
        NS.MrP = Fcon * z / 1000000.0
    End Sub

    ''' <summary>
    ''' Vertical shear resistance, BS 5950-4 6.5.1: vc of BS 8110 table 3.8 on the mean rib
    ''' width, with the decking and bar area per rib as tension steel.
    ''' </summary>
    Private Sub NS_VerticalShearBS()
        Dim bR As Double = NS_RibWidth()
        Dim ds As Double = Deck.ds_M
        Dim As_rib As Double = Deck.Ap * Deck.st / 1000 + NS_BarAreaPerM() * Deck.st / 1000

        Deck.bR = bR
        Deck.ds_V = ds
        Deck.rho = Math.Min(100 * As_rib / (bR * ds), 3)
        NS.vc = NS_vcBS(Deck.rho, ds)
        NS.Vr = bR * ds * NS.vc / Deck.st
        NS.v = NS.Va * Deck.st / (bR * ds)
    End Sub

    ''' <summary>Design concrete shear stress of BS 8110-1 table 3.8 (N/mm2), 0.8 of it for lightweight concrete.</summary>
    Private Function NS_vcBS(ByVal p As Double, ByVal d As Double) As Double
        Dim vc As Double = 0.79 * Math.Min(p, 3) ^ (1 / 3) * Math.Max((400 / d) ^ 0.25, 1) / 1.25 * (Math.Min(Slab.fcu, 40) / 25) ^ (1 / 3)
        If Slab.type = 1 Then vc = 0.8 * vc
        Return vc
    End Function

    ''' <summary>
    ''' Shear bond, BS 5950-4 6.4: m-k resistance Vs1 of the decking, the bar contribution Vs2
    ''' (the bond resistance is the smaller of Vs1 + Vs2 and 2 Vs1), and the end anchorage of
    ''' the studs (0.8 Qk per stud, acting on the lever arm over the shear span) counted at half.
    ''' </summary>
    Private Sub NS_ShearBondBS()
        Dim Vs1, Vs2, Qk, Fa As Single
        Dim Lv As Double = NS.Lv

        Deck.dd = Slab.h - Deck.yp
        Vs1 = (1000 * Deck.dd / 1.25) * (Deck.Mr * Deck.Ap / (1000 * (Lv * 1000)) + Deck.Kr * Math.Sqrt(Slab.fcu)) / 1000
        If Bar.dia > 0 Then
            Vs2 = (((Slab.h - Bar.yr) - 0.2 * Slab.h / 2) / 1.25) * (Bar.py * (Math.PI * Bar.dia ^ 2 / 4) * (1000 / Deck.st) / (Lv * 1000)) / 1000
            NS.V_deck = Math.Min(Vs1 + Vs2, 2 * Vs1) * 1000
        Else
            NS.V_deck = Vs1 * 1000
        End If
        NS.V_bar = Vs2 * 1000

        NS.V_stud = 0
        Stud.pa = 0 : Stud.pa1 = 0 : Stud.pa2 = 0
        If Stud.Use And Stud.No > 0 Then
            Table5(Qk)
            Stud.pa1 = Qk
            Stud.pa = 0.8 * Qk
            Fa = Stud.pa * Stud.No * 1000 / Deck.st
            Stud.pa2 = Fa
            NS.V_stud = Fa * 1000 * Deck.z / (Lv * 1000)
        End If

        NS.VS = NS.V_deck / 1000 + (NS.V_stud / 1000) / 2
        If Deck.Prop = 0 Then
            NS.Vas = NS.Va - 1.4 * (lLoad.dld + lLoad.dlcD + lLoad.reinft) * 0.5 * Slab.Leff * 1.0
        Else
            NS.Vas = NS.Va
        End If
    End Sub

#End Region

#Region "EN 1994-1-1"

    'highest ratio of design moment to the partial-interaction resistance along the span
    Private NS_EC_ff As Single

    ''' <summary>
    ''' Eurocode design forces for the combinations 6.10a (lc1) and 6.10b (lc2) along the span,
    ''' the moment resistance along the span (full connection, or partial connection when the
    ''' longitudinal shear method is 2), and the results records for CalcGraphics.
    ''' </summary>
    Private Sub NS_DesignForcesEC()
        Dim np As Integer = nPoints
        Dim Leff As Double = Slab.Leff
        Dim M1(), V1(), M2(), V2() As Single
        Dim k As Integer
        Dim x, ratio, shape As Double
        Dim Map1, Map2, Va1, Va2 As Single
        Dim MRd(np) As Double
        Dim xmax As Double

        NS_EC_Forces(en_load_combination.EC_lc1, M1, V1)
        NS_EC_Forces(en_load_combination.EC_lc2, M2, V2)
        For k = 1 To np
            Map1 = Math.Max(Map1, M1(k))
            Map2 = Math.Max(Map2, M2(k))
            Va1 = Math.Max(Va1, Math.Abs(V1(k)))
            Va2 = Math.Max(Va2, Math.Abs(V2(k)))
        Next
        NS.Map = Math.Max(Map1, Map2)
        NS.Map2_EC = Map2
        NS.Va = Math.Max(Va1, Va2)
        NS.Va2_EC = Va2

        'resistance along the span; ff is the worst ratio of design moment to resistance
        NS_EC_ff = 0
        For k = 1 To np
            x = Leff / (np - 1) * (k - 1)
            MRd(k) = NS_MRdEC(NS_NcEC(Math.Min(x, Leff - x)), False)
            If MRd(k) > 0 Then
                ratio = Math.Max(M1(k), M2(k)) / MRd(k)
                If ratio > NS_EC_ff Then NS_EC_ff = ratio
            End If
            If Math.Max(M1(k), M2(k)) = NS.Map Then xmax = x
        Next
        'the printed resistance and its terms are those at the section of the largest moment
        NS.MrP = NS_MRdEC(NS_NcEC(Math.Min(xmax, Leff - xmax)), True)

        With rslt_pim
            .slab_res1_uls_lc1 = New lorvara_EC_CommonLib.lorvaraEurocodeLibrary.EC_slab_member_check.EC_slab_PIM.pim_results_type
            .slab_res2_uls_lc2 = New lorvara_EC_CommonLib.lorvaraEurocodeLibrary.EC_slab_member_check.EC_slab_PIM.pim_results_type
            .slab_res3_sls_deflection_imposed_occupancy_partitions = New lorvara_EC_CommonLib.lorvaraEurocodeLibrary.EC_slab_member_check.EC_slab_PIM.pim_results_type
            For k = 1 To np
                x = Leff / (np - 1) * (k - 1)
                .slab_res1_uls_lc1.element_centroid_from_origin.Add(x)
                .slab_res1_uls_lc1.M_des.Add(CDbl(M1(k)))
                .slab_res1_uls_lc1.V_des.Add(CDbl(V1(k)))
                .slab_res1_uls_lc1.M_plRd.Add(MRd(k))
                .slab_res2_uls_lc2.element_centroid_from_origin.Add(x)
                .slab_res2_uls_lc2.M_des.Add(CDbl(M2(k)))
                .slab_res2_uls_lc2.V_des.Add(CDbl(V2(k)))
                .slab_res2_uls_lc2.M_plRd.Add(MRd(k))
                .slab_res3_sls_deflection_imposed_occupancy_partitions.element_centroid_from_origin.Add(x)
            Next
        End With

        'SLS deflections at the same points, 0-based and in metres (imposed, superimposed, props)
        Dim defi(np - 1), defA(np - 1), defP(np - 1) As Single
        Dim maxi, maxA As Single
        For k = 1 To np
            maxi = Math.Max(maxi, NS.defii(k))
            maxA = Math.Max(maxA, NS.defAi(k))
        Next
        For k = 0 To np - 1
            x = k / (np - 1)
            shape = 16 / 5 * x * (1 - 2 * x ^ 2 + x ^ 3)
            If NUMALL = 0 And NUMALR = 0 Then
                defi(k) = NS.def * shape / 1000
                defA(k) = NS.defA * shape / 1000
            Else
                If maxi > 0 Then defi(k) = NS.defii(k + 1) * NS.def / maxi / 1000
                If maxA > 0 Then defA(k) = NS.defAi(k + 1) * NS.defA / maxA / 1000
            End If
            defP(k) = NS.defpr * shape / 1000
        Next
        NS.defii = defi
        NS.defAi = defA
        NS.defPropRem = defP
    End Sub

    ''' <summary>
    ''' Simply supported moments (kNm/m, sagging positive) and shears (kN/m) at the nPoints
    ''' points for one Eurocode combination: the factored uniform loads plus the additional
    ''' loads factored by getFactoredLoadEC_Additional, spread as in calcNSForces.
    ''' </summary>
    Private Sub NS_EC_Forces(ByVal lc As en_load_combination, ByRef M() As Single, ByRef V() As Single)
        Dim np As Single = nPoints
        Dim Leff As Single = Slab.Leff
        Dim f_dld, f_dlc, f_ilo, f_ilp, f_scs, f_sfi, f_ssd, f_reinf, w_udl As Single
        Dim x_start, x_end, beb, ber, load_w, load_width, fac, span_type As Single
        Dim xa(np) As Single
        Dim i As Integer
        Dim Av_mem As Single = NS.Av

        ReDim M(np), V(np)
        For i = 1 To np
            xa(i) = Leff / (np - 1) * (i - 1)
        Next

        GetFactoredLoad_UDL(lc, f_dld, f_dlc, f_ilo, f_scs, f_sfi, f_ilp, f_ssd, f_reinf)
        w_udl = f_dld + f_dlc + f_reinf + f_ilo + f_ilp + f_scs + f_sfi + f_ssd
        NS_AddPatch(M, V, xa, 0, Leff, w_udl, 1000, 1000)

        If NUMALL > 0 Or NUMALR > 0 Then
            Dim fALL(NUMALL), fALR(NUMALR) As Single
            getFactoredLoadEC_Additional(lc, fALL, fALR)

            For i = 1 To NUMALR
                load_width = lLoad.ALR(i, 2) + 2 * lLoad.ALR(i, 3) + 2 * (Slab.h - Deck.h)
                x_start = modUTIL.MAX(0, lLoad.ALR(i, 4) - load_width / 2) / 1000
                x_end = modUTIL.MIN(Leff * 1000, lLoad.ALR(i, 4) + load_width / 2) / 1000
                If lLoad.ALR(i, 1) <> 0 And lLoad.ALR(i, 2) > 0 And x_start < Leff Then
                    load_w = lLoad.ALR(i, 1) / (x_end - x_start)
                    fac = fALR(i) * (lLoad.ALR(i, 2) / 1000) / lLoad.ALR(i, 1)
                    beb = 1000 : ber = 1000
                    NS_AddPatch(M, V, xa, x_start, x_end, load_w * fac, beb, ber)
                End If
            Next

            span_type = SpanType
            For i = 1 To NUMALL
                x_start = lLoad.ALL(i, 4) / 1000
                x_end = lLoad.ALL(i, 5) / 1000
                If lLoad.ALL(i, 1) <> 0 And x_start < Leff And x_end > x_start Then
                    load_width = lLoad.ALL(i, 2) + 2 * lLoad.ALL(i, 3) + 2 * (Slab.h - Deck.h)
                    AverageB(x_start, x_end, load_width, Leff, SPAN, span_type, beb, ber)
                    fac = fALL(i) / lLoad.ALL(i, 1)
                    NS_AddPatch(M, V, xa, x_start, x_end, lLoad.ALL(i, 1) * fac, beb, ber)
                End If
            Next
        End If
        NS.Av = Av_mem
    End Sub

    'load w from x_start to x_end: a load to the right support less the same load from x_end
    Private Sub NS_AddPatch(ByRef M() As Single, ByRef V() As Single, ByRef xa() As Single, ByVal x_start As Single, ByVal x_end As Single, ByVal w As Single, ByVal beb As Single, ByVal ber As Single)
        Dim Ma, Mb, Ra_t, Rb_t As Single
        Dim tM(), tV() As Single
        Dim np As Single = nPoints
        Dim Leff As Single = Slab.Leff
        calcMV_Trap(Ma, Mb, Ra_t, Rb_t, x_start, Leff, w, w, xa, tM, tV, np, beb, ber, Leff)
        NS_AddForces(M, V, tM, tV)
        If x_end < Leff Then
            calcMV_Trap(Ma, Mb, Ra_t, Rb_t, x_end, Leff, -w, -w, xa, tM, tV, np, beb, ber, Leff)
            NS_AddForces(M, V, tM, tV)
        End If
    End Sub

    Private Sub NS_AddForces(ByRef M() As Single, ByRef V() As Single, ByVal tM() As Single, ByVal tV() As Single)
        For i As Integer = 1 To nPoints
            M(i) = M(i) + tM(i)
            V(i) = V(i) + tV(i)
        Next
    End Sub

    ''' <summary>
    ''' Compression in the concrete (N/m) that the longitudinal shear can develop at distance
    ''' Lx (m) from the nearer support: full connection unless the method is partial
    ''' connection (2), where it is tau_u,Rd b Lx plus the end anchorage of the studs
    ''' (EN 1994-1-1 9.7.3(8), 9.7.4), never above full connection.
    ''' </summary>
    Private Function NS_NcEC(ByVal Lx As Double) As Double
        Dim Ncf As Double = NS_NpEC() + NS_BarAreaPerM() * Bar.py / Europsf.gams
        Dim Ppb As Double

        rslt_intermediate.EC_NS_slab_Longitudinal_shear.P_pbRd = 0
        If Stud.Use And Stud.No > 0 Then
            'P_pb,Rd = k_phi d_d0 t f_yp,d with d_d0 = 1.1 d and a = 1.5 d_d0 (k_phi = 2.5)
            Dim dd0 As Double = 1.1 * Stud.dia
            Dim P_pbRd As Double = Math.Min(1 + 1.5 * dd0 / dd0, 6) * dd0 * Deck.t * Deck.py / Europsf.gamm0
            rslt_intermediate.EC_NS_slab_Longitudinal_shear.P_pbRd = P_pbRd / 1000
            Ppb = P_pbRd * Stud.No * 1000 / Deck.st
        End If

        If Deck.LongShearMeth = 2 Then
            NS.tauRD = Deck.tau
            Return Math.Min(Deck.tau * 1000 * Lx * 1000 + Ppb + NS_BarAreaPerM() * Bar.py / Europsf.gams, Ncf)
        End If
        Return Ncf
    End Function

    'design plastic resistance of the effective area of the decking, N/m
    Private Function NS_NpEC() As Double
        Return IIf(Deck.Ape > 0, Deck.Ape, Deck.Ap) * Deck.py / Europsf.gamm0
    End Function

    ''' <summary>
    ''' Sagging resistance (kNm/m) for a concrete compression Nc (N/m), EN 1994-1-1 9.7.2:
    ''' bars at f_sd, the decking share Nc - Nbar on the lever arm of 9.7.3(8) (Figure 9.6) with
    ''' the reduced plastic moment Mpr = 1.25 Mpa (1 - Ncd/Np) of the decking; at full
    ''' connection this is the plastic resistance with the stress block in the topping.
    ''' When record is set the terms go to Deck.dc, z and Fcon.
    ''' </summary>
    Private Function NS_MRdEC(ByVal Nc As Double, ByVal record As Boolean) As Double
        Dim fcd As Double = 0.85 * Slab.fck / Europsf.gamc
        Dim hc As Double = Slab.h - Deck.h
        Dim Np As Double = NS_NpEC()
        Dim Nbar As Double = NS_BarAreaPerM() * Bar.py / Europsf.gams
        Dim e As Double = Deck.yp
        Dim ep As Double = IIf(Deck.PNA > 0, Deck.PNA, Deck.yp)
        Dim x, Ncd, z, Mpr, Mpa As Double

        Nc = Math.Min(Nc, fcd * 1000 * hc)
        x = Nc / (fcd * 1000)
        Ncd = Math.Max(Nc - Nbar, 0)
        Nbar = Nc - Ncd
        z = Slab.h - 0.5 * x - ep + (ep - e) * Ncd / Np
        Mpa = Deck.MplRd * 1000000.0
        Mpr = Math.Min(1.25 * Mpa * (1 - Ncd / Np), Mpa)
        If Mpr < 0 Then Mpr = 0
        If record Then
            Deck.dc = x
            Deck.z = z
            Deck.Fcon = Nc / 1000
            Deck.Fdeck = Ncd / 1000
            Deck.Fbar = Nbar / 1000
            Deck.db = Slab.h - Bar.yr
            NS.eta = Ncd / Np
        End If
        Return (Ncd * z + Nbar * (Slab.h - Bar.yr - x / 2) + Mpr) / 1000000.0
    End Function

    ''' <summary>
    ''' Vertical shear, EN 1994-1-1 9.7.5 with EN 1992-1-1 6.2.2: the greater of v_min bw dp and
    ''' C_Rd,c k (100 rho_l fck)^(1/3) bw dp on the rib width per metre, plus the decking Pw.
    ''' </summary>
    Private Sub NS_VerticalShearEC()
        Dim dp As Double = Slab.h - Deck.yp
        Dim bw As Double = NS_RibWidth() * 1000 / Deck.st
        Dim k As Double = Math.Min(1 + Math.Sqrt(200 / dp), 2)
        Dim rho_l As Double = Math.Min((Deck.Ap + NS_BarAreaPerM()) / (bw * dp), 0.02)
        Dim C_Rdc As Double = 0.18 / Europsf.gamc
        Dim nu_min As Double = 0.035 * k ^ 1.5 * Math.Sqrt(Slab.fck)

        With rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section
            .dp_mm = dp
            .bw = bw
            .k = k
            .rho_l = rho_l
            .C_Rdc = C_Rdc
            .nu_min = nu_min
        End With
        Deck.bR = NS_RibWidth()
        Deck.ds_V = dp
        NS.VRc = Math.Max(nu_min * bw * dp, C_Rdc * k * (100 * rho_l * Slab.fck) ^ (1 / 3) * bw * dp) / 1000
        NS.VRp = Deck.Pw
        NS.Vr = NS.VRc + Deck.Pw
        NS.v = NS.Va * 1000 / (bw * dp)
    End Sub

    ''' <summary>
    ''' Longitudinal shear by the m-k method, EN 1994-1-1 9.7.3(4):
    ''' V_l,Rd = b dp / gamma_VS (m Ap / (b Ls) + k), with the shear span Ls = NS.Lv. It is not
    ''' available (NaN) for a profile without m and k. The partial connection method checks
    ''' the longitudinal shear through the moment resistance instead.
    ''' </summary>
    Private Sub NS_ShearBondEC()
        Dim dp As Double = Slab.h - Deck.yp
        Deck.dd = dp
        NS.Vas = NS.Va
        NS.V_stud = rslt_intermediate.EC_NS_slab_Longitudinal_shear.P_pbRd * 1000 * Stud.No * 1000 / Deck.st
        If Deck.LongShearMeth <> 1 Then
            NS.VS = 0
        ElseIf Deck.Mr = 0 And Deck.Kr = 0 Then
            NS.VS = Single.NaN
        Else
            NS.VS = (1000 * dp / Europsf.gamma_VS) * (Deck.Mr * Deck.Ap / (1000 * (NS.Lv * 1000)) + Deck.Kr) / 1000
        End If
        NS.V_deck = NS.VS * 1000
    End Sub

#End Region

#Region "PUNCHING"

    ''' <summary>
    ''' Punching under the concentrated (parallel and point) loads. Each load's dead and live
    ''' rows are combined into one factored load on a patch b0 x length spread through the
    ''' finishes tf; the effective depth is the topping above the ribs, hc.
    ''' BS 5950-4 6.5.2: stress on the perimeter 1.5 hc out (BS 8110 3.7.7) against vc of the mesh.
    ''' EN 1994-1-1 9.7.6: resistance the smaller of v_Rd,c on the control perimeter 2 hc out and
    ''' v_Rd,max on the loaded perimeter (EN 1992-1-1 6.4.4, 6.4.5).
    ''' The governing load sets Punch.* and ufs.pp; pp is 0 when there are no such loads.
    ''' </summary>
    Private Sub NS_Punching()
        Dim i, j, n As Integer
        Dim P, P1, P2, a1, b1, u0, u1, d, uf, worst As Double
        Dim fALL1(NUMALL), fALR1(NUMALR), fALL2(NUMALL), fALR2(NUMALR) As Single
        Dim fac As Single

        ufs.pp = 0
        Punch.failLoad = "N/A"
        Punch.punchVMax = 0 : Punch.punchVdes = 0 : Punch.shearA = 0 : Punch.W_total = 0 : Punch.VS = 0
        With rslt_intermediate.EC_NS_slab_Punch_shear
            .nu_Rdc = 0 : .nu_Rdmax = 0 : .ShearA_conc = 0 : .ShearA_control = 0
        End With
        If NUMALL = 0 Then Exit Sub
        If curProject.icode = design_code.EC3_EC4 Then
            getFactoredLoadEC_Additional(en_load_combination.EC_lc1, fALL1, fALR1)
            getFactoredLoadEC_Additional(en_load_combination.EC_lc2, fALL2, fALR2)
        End If

        d = Slab.h - Deck.h
        worst = -1
        i = 1
        Do While i <= NUMALL
            'rows of one load share the geometry (columns 2 to 5)
            j = i
            P1 = 0 : P2 = 0
            Do While j <= NUMALL
                If j > i Then
                    If lLoad.ALL(j, 2) <> lLoad.ALL(i, 2) Or lLoad.ALL(j, 3) <> lLoad.ALL(i, 3) Or lLoad.ALL(j, 4) <> lLoad.ALL(i, 4) Or lLoad.ALL(j, 5) <> lLoad.ALL(i, 5) Then Exit Do
                End If
                If curProject.icode = design_code.BS5950 Then
                    fac = IIf(lLoad.ALLt(j) = "L", UKpsf.live, UKpsf.sdead)
                    P1 = P1 + lLoad.ALL(j, 1) * fac * Math.Abs(lLoad.ALL(j, 5) - lLoad.ALL(j, 4)) / 1000
                Else
                    P1 = P1 + fALL1(j) * Math.Abs(lLoad.ALL(j, 5) - lLoad.ALL(j, 4)) / 1000
                    P2 = P2 + fALL2(j) * Math.Abs(lLoad.ALL(j, 5) - lLoad.ALL(j, 4)) / 1000
                End If
                j = j + 1
            Loop
            n = n + 1
            P = Math.Max(P1, P2)
            a1 = lLoad.ALL(i, 2) + 2 * lLoad.ALL(i, 3)
            b1 = Math.Abs(lLoad.ALL(i, 5) - lLoad.ALL(i, 4)) + 2 * lLoad.ALL(i, 3)
            u0 = 2 * (a1 + b1)

            If P > 0 Then
                If curProject.icode = design_code.BS5950 Then
                    u1 = u0 + 12 * d
                    Dim vc As Double = NS_vcBS(100 * Mesh.A / (1000 * d), d)
                    Dim v As Double = P * 1000 / (u1 * d)
                    uf = v / vc
                    If uf > worst Then
                        worst = uf
                        Punch.shearA = u1 * d
                        Punch.punchVMax = v
                        Punch.punchVdes = vc
                        Punch.VS = vc * u1 * d / 1000
                    End If
                Else
                    u1 = u0 + 2 * Math.PI * 2 * d
                    Dim k As Double = Math.Min(1 + Math.Sqrt(200 / d), 2)
                    Dim rho As Double = Math.Min(Mesh.A / (1000 * d), 0.02)
                    Dim nu_Rdc As Double = Math.Max(0.18 / Europsf.gamc * k * (100 * rho * Slab.fck) ^ (1 / 3), 0.035 * k ^ 1.5 * Math.Sqrt(Slab.fck))
                    Dim nu_Rdmax As Double = 0.5 * 0.6 * (1 - Slab.fck / 250) * Slab.fck / Europsf.gamc
                    Dim VRd As Double = Math.Min(nu_Rdc * u1 * d, nu_Rdmax * u0 * d) / 1000
                    uf = P / VRd
                    If uf > worst Then
                        worst = uf
                        With rslt_intermediate.EC_NS_slab_Punch_shear
                            .nu_Rdc = nu_Rdc
                            .nu_Rdmax = nu_Rdmax
                            .ShearA_conc = u0 * d
                            .ShearA_control = u1 * d
                        End With
                        Punch.shearA = u1 * d
                        Punch.punchVMax = P
                        Punch.punchVdes = VRd
                        Punch.VS = VRd
                    End If
                End If
                If uf = worst Then
                    Punch.failLoad = "Load " & n & ": " & Format(P, "0.00") & " kN at " & Format((lLoad.ALL(i, 4) + lLoad.ALL(i, 5)) / 2, "0") & " mm"
                    Punch.W_total = P
                    Punch.ds = d
                    Punch.loadType = 1
                End If
            End If
            i = j
        Loop
        If worst > 0 Then ufs.pp = worst
    End Sub

#End Region

End Module
