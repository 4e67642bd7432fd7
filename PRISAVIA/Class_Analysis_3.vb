' Analyses a beam over three supports: two equal spans of length L, with uniform load w1 on the
' first and w2 on the second. The stiffness is EIs from each outer support to its zero-moment
' point and EIh from there to the middle support. Callers set the inp_ properties and then call
' solver. solver finds the reactions and support rotations by scanning for the root of a
' polynomial, or hands off to solver2 when w2 is not positive or the end reaction comes out
' negative. It then samples def and the bending moment along both spans and stores the peaks and
' shears for the res_ properties.
Imports System.Math

Public Class Class_Analysis_3


    Private m_w1 As Double
    Private m_w2 As Double
    ''' <summary>
    ''' EIs applies from each outer support to its zero-moment point and EIh between those points
    ''' and the middle support; both appear as 1/EI in every formula.
    ''' </summary>
    Private m_EIs As Double
    Private m_EIh As Double
    'Next variables are in kNm
    Private m_Ra As Double 'shoe
    Private m_Rc As Double 'cab
    Private m_Re As Double 'end
    Private m_ta As Double 'shoe
    Private m_tc As Double 'cab
    Private m_te As Double 'end
    ''' <summary>
    ''' Stored as positive magnitudes: m_Msmax is the largest sagging moment (negative in solver's
    ''' sign convention) and m_Mhmax the largest hogging moment.
    ''' </summary>
    Private m_Msmax As Double
    Private m_Mhmax As Double
    ''' <summary>
    ''' Signed deflection of greatest magnitude in the first span (m_d1) and the second span (m_d2),
    ''' each taken from 101 samples.
    ''' </summary>
    Private m_d1 As Double
    Private m_d2 As Double
    ''' <summary>
    ''' Shear just left (m_S1) and just right (m_S2) of the middle support.
    ''' </summary>
    Private m_S1 As Double
    Private m_S2 As Double
    'output values
    Private m_MAX_SHEAR As Double
    Private m_MAX_MOMENT As Double
    Private m_MAX_REACTION As Double
    Private m_MAX_DEFLECTION As Double
    'working variables same as class variables m_w1,m_EIs etc.
    'other supporting variables
    Public m_noruns As Integer

    'input variables for problem analysis
    Private m_SPAN As Double

    Public WriteOnly Property inp_SPAN() As Double
        Set(value As Double)
            m_SPAN = value
        End Set
    End Property
    Public WriteOnly Property inp_w1() As Double
        Set(value As Double)
            m_w1 = value
        End Set
    End Property
    Public WriteOnly Property inp_w2() As Double
        Set(value As Double)
            m_w2 = value
        End Set
    End Property
    Public WriteOnly Property inp_EIs() As Double
        Set(value As Double)
            m_EIs = value
        End Set
    End Property
    Public WriteOnly Property inp_EIh() As Double
        Set(value As Double)
            m_EIh = value
        End Set
    End Property
    Public ReadOnly Property res_R_a() As Double
        Get
            Return m_Ra
        End Get
    End Property
    Public ReadOnly Property res_R_c() As Double
        Get
            Return m_Rc
        End Get
    End Property
    Public ReadOnly Property res_R_e() As Double
        Get
            Return m_Re
        End Get
    End Property
    Public ReadOnly Property res_t_a() As Double
        Get
            Return m_ta
        End Get
    End Property
    Public ReadOnly Property res_t_c() As Double
        Get
            Return m_tc
        End Get
    End Property
    Public ReadOnly Property res_t_e() As Double
        Get
            Return m_te
        End Get
    End Property
    Public ReadOnly Property res_Msmax() As Double
        Get
            Return m_Msmax
        End Get
    End Property
    Public ReadOnly Property res_Mhmax() As Double
        Get
            Return m_Mhmax
        End Get
    End Property
    Public ReadOnly Property res_d1() As Double
        Get
            Return m_d1
        End Get
    End Property
    Public ReadOnly Property res_d2() As Double
        Get
            Return m_d2
        End Get
    End Property
    Public ReadOnly Property res_S1() As Double
        Get
            Return m_S1
        End Get
    End Property
    Public ReadOnly Property res_S2() As Double
        Get
            Return m_S2
        End Get
    End Property
    ''' <summary>
    ''' solver and Init never write the pri_ values; they hold only what callers store.
    ''' </summary>
    Public Property pri_MAX_SHEAR() As Double
        Get
            Return m_MAX_SHEAR
        End Get
        Set(value As Double)
            m_MAX_SHEAR = value
        End Set
    End Property
    Public Property pri_MAX_MOMENT() As Double
        Get
            Return m_MAX_MOMENT
        End Get
        Set(value As Double)
            m_MAX_MOMENT = value
        End Set
    End Property
    Public Property pri_MAX_REACTION() As Double
        Get
            Return m_MAX_REACTION
        End Get
        Set(value As Double)
            m_MAX_REACTION = value
        End Set
    End Property
    Public Property pri_MAX_DEFLECTION() As Double
        Get
            Return m_MAX_DEFLECTION
        End Get
        Set(value As Double)
            m_MAX_DEFLECTION = value
        End Set
    End Property
    ''' <summary>
    ''' Exposed as Double but kept as Integer; CInt rounds halves to even, so 2.5 becomes 2.
    ''' </summary>
    Public Property noruns() As Double
        Get
            Return m_noruns
        End Get
        Set(value As Double)
            m_noruns = CInt(value)
        End Set
    End Property
    Public Sub solver()

        Dim L, Ra, Rc, Re, ta, tc, te, Ru, w1, w2, EIs, EIh, d, p_d, n_d, x, Mmin, Mmax, Msmin, Mhmin, d_d, y As Double
        Dim bi, i As Integer
        L = m_SPAN
        w1 = m_w1
        w2 = m_w2
        EIs = m_EIs
        EIh = m_EIh
        ' With no second-span load, solver2 finds the reactions and rotations and hands them back
        ' through its ByRef arguments for the sampling below.
        If w2 <= 0 Then
            solver2(Ra, Rc, Re, ta, tc, te)
        Else

            'conditon of end reaction zero
            Dim k, a, b, c, d1, d2 As Double

            ' When EIs equals EIh the terms in (1/EIs - 1/EIh) vanish, leaving a = (1 + 1/k)L/8;
            ' for k = 1 that gives a = L/4.
            k = w2 / w1
            a = 0.0
            d = (1 + k ^ 3) / 24 * (1 / EIs - 1 / EIh) * a ^ 4 - (1 + k ^ 2) * L / 6 * (1 / EIs - 1 / EIh) * a ^ 3 +
            (1 + k) * L ^ 2 / 4 * (1 / EIs - 1 / EIh) * a ^ 2 - L ^ 3 * a / (3 * EIs) + (1 + 1 / k) * L ^ 4 / (24 * EIs)
            ' Steps a from zero by 0.0001 until d is no longer positive, so a overshoots the root
            ' by under one step; the loop ends only if d reaches zero or below.
            Do While d > 0
                a = a + 0.0001
                d = (1 + k ^ 3) / 24 * (1 / EIs - 1 / EIh) * a ^ 4 - (1 + k ^ 2) * L / 6 * (1 / EIs - 1 / EIh) * a ^ 3 +
            (1 + k) * L ^ 2 / 4 * (1 / EIs - 1 / EIh) * a ^ 2 - L ^ 3 * a / (3 * EIs) + (1 + 1 / k) * L ^ 4 / (24 * EIs)

            Loop
            ' Continuing the k = 1, equal-stiffness case, b = L/4, so Ra = Re = 3wL/8.
            b = a * k
            Re = w2 / 2 * (L - a)
            Ra = w1 / 2 * (L - b)
            ' Vertical equilibrium; in the example Rc = 2wL - 3wL/4 = 5wL/4.
            Rc = w1 * L + w2 * L - Ra - Re
            tc = w1 / L * ((L - b) ^ 4 / (24 * EIs) - (L - b) ^ 2 * b ^ 2 / (4 * EIh) - (L - b) * b ^ 3 / (3 * EIh) - b ^ 4 / (8 * EIh))
            ta = w1 * (2 * Ra / w1) ^ 3 / (24 * EIs) - w1 * (L - 2 * Ra / w1) ^ 3 / (6 * EIh) - Ra * (L - 2 * Ra / w1) ^ 2 / (2 * EIh) - tc
            te = w2 * (2 * Re / w2) ^ 3 / (24 * EIs) - w2 * (L - 2 * Re / w2) ^ 3 / (6 * EIh) - Re * (L - 2 * Re / w2) ^ 2 / (2 * EIh) + tc

            m_Ra = Ra
            m_Rc = Rc
            m_Re = Re
            m_ta = ta
            m_tc = tc
            m_te = te
            Dim xx As Double
            xx = 2 * L - 2 * Re / w2
            ' 2*Re/w2 is the distance from the far end to the second span's zero-moment point; it
            ' is negative only when Re is negative, and solver2 then overwrites every reaction and
            ' rotation.
            If 2 * Re / w2 < 0.0 Then
                solver2(Ra, Rc, Re, ta, tc, te)
            End If
        End If
        Msmin = 0.0
        Mhmin = 0.0
        d_d = 0.0
        p_d = 0.0
        'Deflection at shoe end 
        For i = 0 To 100
            x = i * L / 100
            y = def(x, L, w1, w2, EIs, EIh, Ra, Rc, Re, ta, tc, te)
            Mmin = -Ra * x + w1 * x ^ 2 / 2
            ' Compares magnitudes but keeps the sign of the extreme deflection.
            If Abs(y) > Abs(d_d) Then d_d = y
            If Mmin < Msmin Then Msmin = Mmin
            If Mmin > Mhmin Then Mhmin = Mmin
        Next i

        For i = 100 To 200
            x = i * L / 100
            y = def(x, L, w1, w2, EIs, EIh, Ra, Rc, Re, ta, tc, te)
            ' Past the middle support the moment gains Rc, and the w1 load stops at L, acting as
            ' its resultant w1*L at L/2, while w2 starts.
            Mmin = -Ra * x + w1 * x ^ 2 / 2 - Rc * (x - L) - w1 * (x - L) ^ 2 / 2 + w2 * (x - L) ^ 2 / 2
            If Abs(y) > Abs(p_d) Then p_d = y
            If Mmin < Msmin Then Msmin = Mmin
            If Mmin > Mhmin Then Mhmin = Mmin
        Next i

        m_Msmax = -Msmin
        m_Mhmax = Mhmin

        m_d1 = d_d
        m_d2 = p_d

        Dim Sh_hmax, Sc_hmax, Sp_max As Double
        ' S1 = w1*L - Ra and S2 = Ra + Rc - w1*L; in the equal example both equal 5wL/8.
        Sh_hmax = -Ra + w1 * L
        Sc_hmax = (-Ra + w1 * L - Rc) * (-1)
        m_S1 = Sh_hmax
        m_S2 = Sc_hmax
        Sp_max = Sh_hmax
        If Sh_hmax < Sc_hmax Then Sp_max = Sc_hmax
    End Sub
    ''' <summary>
    ''' Handles the case where the second span has no EIs part: te is fixed at zero and def treats
    ''' that span as EIh throughout. It stores results both in the fields and in its untyped ByRef
    ''' arguments.
    ''' </summary>
    Private Sub solver2(ByRef Ra, ByRef Rc, ByRef Re, ByRef ta, ByRef tc, ByRef te)


        Dim L, Ra0, Rc0, Re0, ta0, tc0, te0, Ru, w1, w2, EIs, EIh, d, p_d, n_d, x, Mmin, Mmax As Double
        Dim i, bi As Integer
        L = m_SPAN
        w1 = m_w1
        w2 = m_w2
        EIs = m_EIs
        EIh = m_EIh

        x = 0.0
        ' With equal stiffness the root is x = (w1 + w2)L/(8*w1); for w2 = 0 that is L/8, giving
        ' Ra = 7w1L/16 and Re = -w1L/16.
        d = w1 / 24 * (1 / EIs - 1 / EIh) * x ^ 4 - w1 * L / 6 * (1 / EIs - 1 / EIh) * x ^ 3 + w1 * L ^ 2 / 4 * (1 / EIs - 1 / EIh) * x ^ 2 _
            - w1 * L ^ 3 * x / 6 * (1 / EIs + 1 / EIh) + w1 * L ^ 4 / (24 * EIs) + w2 * L ^ 4 / (24 * EIh)
        Do While d > 0.0
            x = x + 0.0001
            d = w1 / 24 * (1 / EIs - 1 / EIh) * x ^ 4 - w1 * L / 6 * (1 / EIs - 1 / EIh) * x ^ 3 + w1 * L ^ 2 / 4 * (1 / EIs - 1 / EIh) * x ^ 2 _
                - w1 * L ^ 3 * x / 6 * (1 / EIs + 1 / EIh) + w1 * L ^ 4 / (24 * EIs) + w2 * L ^ 4 / (24 * EIh)
        Loop

        ' Re turns negative whenever w1*x exceeds w2*L, as in the w2 = 0 example.
        Re = w2 * L / 2 - w1 * x / 2 '2
        Ra = w1 / 2 * (L - x) '2
        Rc = L * w1 + L * w2 - Ra - Re '2
        ' Rotation at the middle support from the second span alone, with EIh over its whole
        ' length.
        tc = w2 * L ^ 3 / (8 * EIh) - Re * L ^ 2 / (3 * EIh) '2

        ta = w1 * (2 * Ra / w1) ^ 3 / (24 * EIs) - w1 * (L - 2 * Ra / w1) ^ 3 / (6 * EIh) - Ra * (L - 2 * Ra / w1) ^ 2 / (2 * EIh) - tc '2

        te = 0

        m_Ra = Ra
        m_Rc = Rc
        m_Re = Re
        m_ta = ta
        m_tc = tc
        m_te = te
    End Sub
    ''' <summary>
    ''' Deflection at position x from 0 to 2L, in four pieces: EIs up to xa, EIh from xa to L, EIh
    ''' from L to xe, and EIs beyond xe. Each piece integrates the moment and adds the rotation at
    ''' its nearest support. xa = 2*Ra/w1 is where the first-span moment is zero; Ra = 30 and w1 =
    ''' 10 give xa = 6.
    ''' </summary>
    Private Function def(ByVal x As Double, ByVal L As Double, ByVal w1 As Double, ByVal w2 As Double, ByVal EIs As Double, ByVal EIh As Double, ByVal Ra As Double, ByVal Rc As Double, ByVal Re As Double, ByVal ta As Double, ByVal tc As Double, ByVal te As Double)

        Dim xa, xc, xe As Double
        Dim xt As Object

        'Re /w2 point of zero shear force for second span
        xa = 2 * Ra / w1
        ' xe starts the far-end EIs region; with no second-span load it is 2L, so the third branch
        ' covers the whole second span.
        If w2 > 0 Then
            xe = 2 * L - 2 * Re / w2
            xt = Re
        Else
            xe = 2 * L
            xt = -Re
        End If

        'Re,xt,tc,te loads for xe <x<2*L

        If x <= xa Then
            ' Rotation term combines ta with the EIs integration constant at xa.
            def = Ra * (x ^ 3) / (6 * EIs) - w1 * x ^ 4 / (24 * EIs) - (ta + w1 * xa ^ 3 / (24 * EIs)) * x
        ElseIf x <= L Then
            ' Measured back from the middle support by L - x, using tc as the slope there.
            def = (Ra + w1 * (L - xa)) * (L - x) ^ 3 / (6 * EIh) - w1 * (L - x) ^ 4 / (24 * EIh) - (Ra * (L - xa) + w1 * (L - xa) ^ 2 / 2) * (L - x) ^ 2 / (2 * EIh) - tc * (L - x)
        ElseIf x <= xe Then

            ' Mirrors the previous piece for the second span, measured forward by x - L.
            def = (xt + w2 * (xe - L)) * (x - L) ^ 3 / (6 * EIh) - w2 * (x - L) ^ 4 / (24 * EIh) - (xt * (xe - L) + w2 * (xe - L) ^ 2 / 2) * (x - L) ^ 2 / (2 * EIh) + tc * (x - L)
        Else

            ' Measured from the far support by 2L - x, with te and EIs.
            def = Re * (2 * L - x) ^ 3 / (6 * EIs) - w2 * (2 * L - x) ^ 4 / (24 * EIs) - (te + w2 * (2 * L - xe) ^ 3 / (24 * EIs)) * (2 * L - x)
        End If


    End Function

    ''' <summary>
    ''' Clears loads, stiffnesses and results; it leaves m_SPAN, the pri_ values and m_noruns
    ''' unchanged, and it always returns True.
    ''' </summary>
    Public Function Init() As Boolean

        m_w1 = 0.0
        m_w2 = 0.0
        m_EIs = 0
        m_EIh = 0
        'Next variables are in kNm
        m_Ra = 0 'shoe
        m_Rc = 0 'cab
        m_Re = 0 'end
        m_ta = 0 'shoe
        m_tc = 0 'cab
        m_te = 0 'end
        m_Msmax = 0.0
        m_Mhmax = 0.0
        m_d1 = 0.0
        m_d2 = 0.0
        m_S1 = 0.0
        m_S2 = 0.0

        Return True

    End Function


End Class
