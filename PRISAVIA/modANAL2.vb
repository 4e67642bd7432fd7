Imports lorvara_EC_CommonLib.lorvaraEurocodeSupportCalcs
Module modANAL2
#Region "COMPOSITE SLAB DESIGN"

#Region "CS DEFLECTION AND BENDING MOMENT & SHEAR FORCE CALCS"

    ''' <summary>
    ''' Returns, through ByRef arguments, the clear span and effective span of one deck bay, and the
    ''' number of deck spans. With props, the member span is split into deck_prop + 1 equal bays,
    ''' and half of the support width and half of the prop width are taken off each bay; widths are
    ''' in mm and spans in m. Example: member_span 6, deck_prop 1 and both widths 100 give clearspan
    ''' 3 − 0.1 = 2.9; with Deck_h 60 on a non-deep deck, Leff_C = Min(3, 2.96) = 2.96.
    ''' </summary>
    Public Sub calcCSLeff(ByVal span_type As Integer, ByVal Deck_bearingW As Double, ByVal Deck_h As Double, ByVal member_span As Double, ByVal deck_prop As Integer,
                          ByVal Support_Width As Double, ByVal prop_Width As Double, ByRef nospans As Double, ByRef clearspan As Double, ByRef Leff_C As Double)

        ' Unpropped: the whole member span less one support width, converted from mm to m.
        If deck_prop = 0 Then
            clearspan = member_span - Support_Width / 1000
        Else
            clearspan = member_span / (deck_prop + 1) - (Support_Width + prop_Width) / 2 / 1000
        End If

        ' The deck type comes from the module-level typeofdeck, not from a parameter. Deep decks
        ' add the bearing width to the clear span and other decks add the deck height. In both
        ' cases Leff never exceeds the bay length.
        If typeofdeck = typeofdeck_index.Deep_Deck Then
            Leff_C = Math.Min(member_span / (deck_prop + 1), clearspan + Deck_bearingW / 1000)
        Else
            Leff_C = Math.Min(member_span / (deck_prop + 1), clearspan + Deck_h / 1000)
        End If

        ' Bays per member multiplied by span_type give the number of deck spans used by the force
        ' routines.
        nospans = (deck_prop + 1) * span_type

    End Sub


    ''' <summary>
    ''' Normal-stage effective span: the clear span plus a bearing allowance, capped at the beam
    ''' span. For non-deep decks the allowance is the slab depth minus deck_yp, both in mm and
    ''' converted to m.
    ''' </summary>
    Public Sub calcNSLeff(ByVal beam_span As Single, Support_width As Single, ByVal deck_type As typeofdeck_index, deck_bearing As Single, slab_h As Single, deck_yp As Single, ByRef Leff_N As Single, ByRef clear_span As Single)

        clear_span = beam_span - SupWidth / 1000

        If deck_type = typeofdeck_index.Deep_Deck Then
            Leff_N = Math.Min(beam_span, clear_span + deck_bearing / 1000)
        Else
            ' Example: beam_span 4, SupWidth 100, slab_h 130 and deck_yp 30 give clear_span 3.9
            ' and Leff_N = Min(4, 3.9 + 0.1) = 4.
            Leff_N = Math.Min(beam_span, clear_span + slab_h / 1000 - deck_yp / 1000)
        End If


    End Sub


    ''' <summary>
    ''' Runs the IEM solver on a two-span deck twice, once with ULS loads and once with SLS loads,
    ''' and picks sagging, hogging, shear and reaction values out of the returned diagrams. The
    ''' solver is given zero-length outer spans, and the array positions read below take span 1 to
    ''' lie at indices 501–1000 and the internal support at 1000/1001. The outputs ending in W, and
    ''' pd, come back from RedistributeBM, which is fed the ULS values; loc_pdlim is passed through
    ''' to it unchanged.
    ''' </summary>
    Public Sub IEM_double_span( _
ByVal SPAN1 As Double, _
ByVal SPAN2 As Double, _
ByVal span1loadULS As Double, _
ByVal span2loadULS As Double, _
ByVal patchloadULS As Double, _
ByVal span1loadSLS As Double, _
ByVal span2loadSLS As Double, _
ByVal patchloadSLS As Double, _
ByVal patchloadstart As Double, _
ByVal patchloadend As Double, _
ByVal loc_pdlim As Single, _
ByRef pd As Single, _
ByVal EIhog_k As Double, _
ByVal EIhog_m As Double, _
ByVal EIhog_noshear As Double, _
ByVal EIsag As Double, _
ByVal FvRd As Double, _
ByVal deck_prop As Integer, _
ByVal leff As Double, _
ByVal Mr As Double, _
ByRef Map As Double, _
ByRef Man As Double, _
ByRef VaM As Double, _
ByRef Va As Double, _
ByRef Ra As Double, _
ByRef xmPindx As Integer, _
ByRef xmP As Double, _
ByRef ManW As Double, _
ByRef VaW As Double, _
ByRef RaW As Double, _
ByRef VaMW As Double, _
ByRef ManSLS As Double, _
ByRef VaSLS As Double, _
ByVal version As curVersion_index
)

        Dim dummy_xcoord() As Double = Nothing
        Dim double_span As lorvara_IEM_method
        Dim txx() As Double
        Dim ShearDiagram() As Double = Nothing
        txx = Nothing
        double_span = New lorvara_IEM_method
        Dim utils As New lorvara_cls_utils


        ' The stiffness and shear-resistance properties must be set on the solver before main is
        ' called, because main itself receives only spans, loads and patch limits.
        double_span.EIhog_k = EIhog_k
        double_span.EIhog_m = EIhog_m
        double_span.EIhog_noshear = EIhog_noshear
        double_span.EIsag = EIsag
        double_span.FvRd = FvRd

        'note eventhough single point load have to consider input "patchloadULS" as a single ponit load 
        double_span.main(0.0, SPAN1, SPAN2, 0.0, span1loadULS, span2loadULS, patchloadULS, patchloadstart, patchloadend, dummy_xcoord, ShearDiagram, txx)

        ' Sagging moments come out negative in txx, so the minimum over span 1 is the largest
        ' sagging moment. It stays signed here; absolute values are taken only when it is handed
        ' to RedistributeBM.
        Map = utils.get_minimum_of_array(txx, 501, 1000)

        ' Moment at the internal support, kept signed.
        Man = txx(1001)

        ' VaM is the larger shear magnitude on either side of the internal support, and Va is the
        ' sum of both, which is the internal-support reaction. Example: shears of −12 and +10 give
        ' VaM 12 and Va 22.
        VaM = Math.Max(Math.Abs(ShearDiagram(1000)), Math.Abs(ShearDiagram(1001)))
        Va = Math.Abs(ShearDiagram(1000)) + Math.Abs(ShearDiagram(1001))
        Ra = Math.Abs(ShearDiagram(501))        'Reaction at 1st support concrete to block

        ' IndexOf returns the first position equal to Map, so with a tie the leftmost point is
        ' reported; the solver converts that index into a coordinate.
        xmPindx = Array.IndexOf(txx, Map)
        xmP = double_span.get_coordinate_at_indx_position(xmPindx)

        ' Only magnitudes of Map, Man and Va are handed over, so RedistributeBM sees positive
        ' values whatever sign convention the solver uses.
        RedistributeBM(deck_prop, loc_pdlim, leff, Mr, Math.Abs(Map), Math.Abs(Man), Math.Abs(Va), Ra, VaM, ManW, VaW, pd, RaW, VaMW)

        'Find forces for SLS 
        double_span.main(0.0, SPAN1, SPAN2, 0.0, span1loadSLS, span2loadSLS, patchloadSLS, patchloadstart, patchloadend, dummy_xcoord, ShearDiagram, txx)

        ' The SLS call to main reuses and overwrites ShearDiagram and txx. For that reason every
        ' ULS value had to be read above, before this second run.
        ManSLS = txx(1001)
        VaSLS = Math.Abs(ShearDiagram(1000)) + Math.Abs(ShearDiagram(1001))

    End Sub

    ''' <summary>
    ''' Same sequence as IEM_double_span, but the three spans are passed straight to the solver
    ''' without zero-length outer spans, so the readings shift. Span 1 lies in indices 0–501, and
    ''' the first internal support sits at 500/501.
    ''' </summary>
    Public Sub IEM_triple_span( _
ByVal SPAN1 As Double, _
ByVal SPAN2 As Double, _
ByVal SPAN3 As Double, _
ByVal span1loadULS As Double, _
ByVal span2loadULS As Double, _
ByVal span3loadULS As Double, _
ByVal patchloadULS As Double, _
ByVal span1loadSLS As Double, _
ByVal span2loadSLS As Double, _
ByVal span3loadSLS As Double, _
ByVal patchloadSLS As Double, _
ByVal patchloadstart As Double, _
ByVal patchloadend As Double, _
ByVal loc_pdlim As Single, _
ByRef pd As Single, _
ByVal EIhog_k As Double, _
ByVal EIhog_m As Double, _
ByVal EIhog_noshear As Double, _
ByVal EIsag As Double, _
ByVal FvRd As Double, _
ByVal deck_prop As Integer, _
ByVal leff As Double, _
ByVal Mr As Double, _
ByRef Map As Double, _
ByRef Man As Double, _
ByRef VaM As Double, _
ByRef Va As Double, _
ByRef Ra As Double, _
ByRef xmPindx As Integer, _
ByRef xmP As Double, _
ByRef ManW As Double, _
ByRef VaW As Double, _
ByRef RaW As Double, _
ByRef VaMW As Double, _
ByRef ManSLS As Double, _
ByRef VaSLS As Double, _
ByVal version As curVersion_index
)

        Dim dummy_xcoord() As Double = Nothing
        Dim triple_span As lorvara_IEM_method
        Dim txx() As Double
        Dim ShearDiagram() As Double = Nothing
        txx = Nothing
        triple_span = New lorvara_IEM_method
        Dim utils As New lorvara_cls_utils

        triple_span.EIhog_k = EIhog_k
        triple_span.EIhog_m = EIhog_m
        triple_span.EIhog_noshear = EIhog_noshear
        triple_span.EIsag = EIsag
        triple_span.FvRd = FvRd

        'note eventhough single point load have to consider input "patchloadULS" as a single ponit load 
        triple_span.main(SPAN1, SPAN2, SPAN3, span1loadULS, span2loadULS, span3loadULS, patchloadULS, patchloadstart, patchloadend, dummy_xcoord, ShearDiagram, txx)

        ' The minimum over span 1 is its largest sagging moment, because sagging values are
        ' negative.
        Map = utils.get_minimum_of_array(txx, 0, 501)

        ' Moment at the first internal support, kept signed.
        Man = txx(501)

        ' The larger shear magnitude beside the first internal support and the sum of both, as in
        ' the two-span case. Example: −9 and +7 give VaM 9 and Va 16.
        VaM = Math.Max(Math.Abs(ShearDiagram(500)), Math.Abs(ShearDiagram(501)))
        Va = Math.Abs(ShearDiagram(500)) + Math.Abs(ShearDiagram(501))
        ' Unlike the two-span routine, Ra keeps the sign of the shear ordinate at index 1. The
        ' envelope therefore compares reaction magnitudes.
        Ra = ShearDiagram(1)        'Reaction at 1st support concrete to block

        xmPindx = Array.IndexOf(txx, Map)
        xmP = triple_span.get_coordinate_at_indx_position(xmPindx)

        ' Same hand-over to RedistributeBM as the two-span case, with the first-support reaction
        ' in Ra.
        RedistributeBM(deck_prop, loc_pdlim, leff, Mr, Math.Abs(Map), Math.Abs(Man), Math.Abs(Va), Ra, VaM, ManW, VaW, pd, RaW, VaMW)

        'Find forces for SLS 
        triple_span.main(SPAN1, SPAN2, SPAN3, span1loadSLS, span2loadSLS, span3loadSLS, patchloadSLS, patchloadstart, patchloadend, dummy_xcoord, ShearDiagram, txx)

        ' Read only after the SLS run has overwritten txx and ShearDiagram.
        ManSLS = txx(501)
        VaSLS = Math.Abs(ShearDiagram(500)) + Math.Abs(ShearDiagram(501))

    End Sub

    ''' <summary>
    ''' Construction-stage force envelope for a deck on one, two or three spans. Loads arrive in
    ''' kN-based units and are scaled to N below; every output is scaled back by 1/1000 at the end.
    ''' The order is fixed: deflection first, then the ponding decision, then factored forces using
    ''' a Qk1c that may now include ponding, so that every load arrangement sees the heavier
    ''' concrete load.
    ''' </summary>
    Public Sub calcCSForces2(
                            ByVal SPAN_1 As Double,
                            ByVal SPAN_2 As Double,
                            ByVal SPAN_3 As Double,
                            ByVal leff As Double,
                            ByVal EIsag As Double,
                            ByVal EIhog_noshear As Double,
                            ByVal FvRd As Double,
                            ByVal rho_concrete As Double,
                            ByVal Mr As Double,
                            ByVal EIhog_k As Double,
                            ByVal EIhog_m As Double,
                            ByVal gamma_G As Double,
                            ByVal gamma_Q As Double,
                            ByVal Gk1a_sup As Double,
                            ByVal Qk1a As Double,
                            ByVal Qk1b As Double,
                            ByVal Qk1c As Double,
                            ByVal nospans As Integer,
                            ByVal deck_prop As Integer,
                            ByVal deck_em As Double,
                            ByVal deck_ix As Double,
                            ByRef Map As Double,
                            ByRef RLP As Double,
                            ByRef xmP As Double,
                            ByRef ManW As Double,
                            ByRef Mapn As Double,
                            ByRef RLM As Double,
                            ByRef VaW As Double,
                            ByRef VaMW As Double,
                            ByRef VaWMaxReac As Double,
                            ByRef ManWMaxReac As Double,
                            ByRef VaMWMaxReac As Double,
                            ByRef VaMMaxOverallShear As Double,
                            ByRef VAMWMaxIntermShear As Double,
                            ByRef ManWMaxIntermShear As Double,
                            ByRef ManSLS As Double,
                            ByRef VaSLSMaxHog As Double,
                            ByRef VaSLS As Double,
                            ByRef ManSLSMaxReac As Double,
                            ByRef RcUP As Double,
                            ByRef defC_excl As Double,
                            ByRef defC As Double,
                            ByRef load_concrete_incl_ponding As Double,
                            ByRef load_ponding_component As Double,
                            ByRef FAIL As Boolean,
                            ByRef fail_reason As String,
                            ByRef isPondingApplied As Boolean,
                            ByRef pd_max As Double,
                            ByVal version As curVersion_index,
                            ByRef Rmax As Double
                            )

        Dim span1loadULS As Double, span2loadULS As Double, span3loadULS As Double, patchloadULS As Double, patchloadstart As Double, patchloadend As Double
        Dim span1loadSLS As Double, span2loadSLS As Double, span3loadSLS As Double, patchloadSLS As Double
        Dim loc_pdlim As Single

        ' pd is written by every IEM call and copied into pd_inc after each arrangement.
        Dim pd As Single
        Dim CurCount As Integer

        'forces of the simply supported span
        Dim Mss1, Mss2, Rss1, Rss2, def_ULS As Double

        'forces of the five load arrangements used for the envelope
        Dim Map1, Man1, ManW1, Va1, VaM1, VaW1, Ra1, xmP1, RaW1, VaMW1, ManSLS1, VaSLS1, xmPindx1 As Double
        Dim Map2, Man2, ManW2, Va2, VaM2, VaW2, Ra2, xmP2, RaW2, VaMW2, ManSLS2, VaSLS2, xmPindx2 As Double
        Dim Map3, Man3, ManW3, Va3, VaM3, VaW3, Ra3, xmP3, RaW3, VaMW3, ManSLS3, VaSLS3, xmPindx3 As Double
        Dim Map4, Man4, ManW4, Va4, VaM4, VaW4, Ra4, xmP4, RaW4, VaMW4, ManSLS4, VaSLS4, xmPindx4 As Double
        Dim Map5, Man5, ManW5, Va5, VaM5, VaW5, Ra5, xmP5, RaW5, VaMW5, ManSLS5, VaSLS5, xmPindx5 As Double

        ' Reset so that the flag reports only this call's decision.
        isPondingApplied = False

        ' The third span always equals the first, and with three or more spans the second does
        ' too. Only a two-span layout can therefore be unequal.
        SPAN_3 = SPAN_1
        If nospans >= 3 Then SPAN_2 = SPAN_1

        'convert to SI units
        Mr = Mr * 1000.0#
        ' Only the sagging and shear-free hogging stiffnesses are divided by 10^6; EIhog_k and
        ' EIhog_m are passed to the solver unscaled.
        EIsag /= 1000000.0#
        EIhog_noshear /= 1000000.0#

        'SI units kN/m to  N/m
        Gk1a_sup = Gk1a_sup * 1000.0#
        ' Imposed and construction loads are scaled from kN/m to N/m, matching the permanent load
        ' above.
        Qk1a = Qk1a * 1000.0#
        Qk1b = Qk1b * 1000.0#
        Qk1c = Qk1c * 1000.0#

        'SI units kN/m to  N/m
        FvRd = FvRd * 1000.0#

        ' One solver object serves the two- and three-span deflection runs and, for unequal two
        ' spans, the final reaction check. Its stiffness is set in the first Select and kept for
        ' the later runs.
        Dim double_equal_span As New lorvara_IEM_method
        Dim sbe As New lorvara_cls_SimpleBeamEquations
        Dim utils As New lorvara_cls_utils

        ' All arrangement loads start at zero. patchloadULS, patchloadstart and patchloadend are
        ' still zero when the ponding rerun below passes them, so that rerun carries no patch
        ' load.
        span1loadULS = 0
        span2loadULS = 0
        span3loadULS = 0
        patchloadULS = 0
        span1loadSLS = 0
        span2loadSLS = 0
        span3loadSLS = 0
        patchloadSLS = 0
        patchloadstart = 0
        patchloadend = 0

        Dim unfactored_cdefl() As Double = Nothing
        Dim shear_diagram() As Double = Nothing
        Dim moment_diagram() As Double = Nothing

        ' Ponding-depth limit handed to RedistributeBM through every IEM call.
        loc_pdlim = 100.0F

        Dim is_unequal_span_situation As Boolean
        ' Tolerance of 0.01 in span units: spans of 4.00 and 4.005 count as equal, while 4.0 and
        ' 3.9 do not.
        If ((nospans = 2) And (Math.Abs(SPAN_1 - SPAN_2) > 0.01)) Then
            is_unequal_span_situation = True
        Else
            is_unequal_span_situation = False
        End If

        Select Case nospans
            Case 1
                ' Single span: closed-form simple-beam solution with both partial factors set to
                ' 1, giving the unfactored deflection. The deck modulus and inertia are scaled by
                ' 10^9 and 10^-12 before the call, and the result is scaled by 1000.
                sbe.calcForces_comdek_unpropped_simply_supported_span(leff, nospans, deck_em * 1000000000.0#, deck_ix / 1000000000000.0#, 1.0#, 1.0#, Gk1a_sup, Qk1a, Qk1b, Qk1c, Mss1, Mss2, Rss1, Rss2, defC)
                defC = defC * 1000.0#

            Case Is = 2

                double_equal_span.EIhog_k = EIhog_k
                double_equal_span.EIhog_m = EIhog_m
                double_equal_span.EIhog_noshear = EIhog_noshear
                double_equal_span.EIsag = EIsag
                double_equal_span.FvRd = FvRd

                'SLS includes the deformation pre-propping in D
                span1loadSLS = Gk1a_sup + Qk1c
                ' Both spans carry the same SLS UDL, permanent load plus Qk1c. The solver fills
                ' unfactored_cdefl, and the most negative value in it is the largest deflection.
                double_equal_span.main(0.0, SPAN_1, SPAN_2, 0.0, span1loadSLS, span1loadSLS, patchloadSLS, patchloadstart, patchloadend, unfactored_cdefl, shear_diagram, moment_diagram)

                ' Magnitude of the most negative deflection, then scaled by 1000.
                defC = Math.Abs(utils.get_minimum_of_array(unfactored_cdefl))

                defC = defC * 1000.0#

            Case Else

                double_equal_span.EIhog_k = EIhog_k
                double_equal_span.EIhog_m = EIhog_m
                double_equal_span.EIhog_noshear = EIhog_noshear
                double_equal_span.EIsag = EIsag
                double_equal_span.FvRd = FvRd

                'SLS includes the deformation pre-propping in D
                span1loadSLS = Gk1a_sup + Qk1c
                ' Three spans, all carrying the same SLS UDL; the deflection is read the same way
                ' as for two spans.
                double_equal_span.main(SPAN_1, SPAN_2, SPAN_3, span1loadSLS, span1loadSLS, span1loadSLS, patchloadSLS, patchloadstart, patchloadend, unfactored_cdefl, shear_diagram, moment_diagram)

                defC = Math.Abs(utils.get_minimum_of_array(unfactored_cdefl))

                defC = defC * 1000.0#
        End Select

        ' Deflection before any ponding, kept for the caller; defC itself may be overwritten
        ' below.
        defC_excl = defC

        Dim case_0 As Boolean = False
        ' case_0 holds when the deflection is below one tenth of the slab depth. For example,
        ' Slab.h 150 and defC 12 give 0.08, so case_0 is True.
        If defC / Slab.h < 0.1 Then case_0 = True Else case_0 = False

        Dim case_1 As Boolean = False
        ' case_1 holds when defC is below both limits: leff converted to mm and divided by
        ' lLoad.cdLnP, and lLoad.cdLAnP.
        If defC < Math.Min((leff * 1000 / lLoad.cdLnP), lLoad.cdLAnP) Then case_1 = True Else case_1 = False

        ' The condition reduces to Not (case_0 And case_1): ponding is skipped only when both
        ' checks pass, unless the version forces it. Example: case_0 True and case_1 False still
        ' applies ponding.
        If case_0 = False Or (case_0 = True And case_1 = False) Or version = curVersion_index.RichardLees Then

            'apply the ponding load and recalculate the deflection
            calcLoads_ponding(rho_concrete, defC, Qk1c / 1000, load_concrete_incl_ponding, load_ponding_component)

            Qk1c = load_concrete_incl_ponding * 1000

            isPondingApplied = True

            ' Deflection is recomputed with the heavier concrete load so that defC includes
            ' ponding. The solver keeps the stiffness set in the first pass.
            Select Case nospans
                Case 1
                    sbe.calcForces_comdek_unpropped_simply_supported_span(leff, nospans, deck_em * 1000000000.0#, deck_ix / 1000000000000.0#, 1.0#, 1.0#, Gk1a_sup, Qk1a, Qk1b, Qk1c, Mss1, Mss2, Rss1, Rss2, defC)
                    defC = defC * 1000.0#

                Case Is = 2
                    'SLS includes the deformation pre-propping in D
                    Dim load_SLS As Double = Gk1a_sup + Qk1c
                    double_equal_span.main(0.0, SPAN_1, SPAN_2, 0.0, load_SLS, load_SLS, patchloadULS, patchloadstart, patchloadend, unfactored_cdefl, shear_diagram, moment_diagram)

                    defC = Math.Abs(utils.get_minimum_of_array(unfactored_cdefl))

                    defC = defC * 1000.0#

                Case Else
                    'SLS includes the deformation pre-propping in D
                    Dim load_SLS As Double = Gk1a_sup + Qk1c
                    double_equal_span.main(SPAN_1, SPAN_2, SPAN_3, load_SLS, load_SLS, load_SLS, patchloadULS, patchloadstart, patchloadend, unfactored_cdefl, shear_diagram, moment_diagram)

                    defC = Math.Abs(utils.get_minimum_of_array(unfactored_cdefl))

                    defC = defC * 1000.0#
            End Select
        End If

        'calc forces after defC_incl_pond is available
        If (nospans = 1) Then
            ' Single span: factored forces from the same simple-beam routine. The larger of the
            ' two moments and of the two reactions is used, divided by 1000 to return from N.
            sbe.calcForces_comdek_unpropped_simply_supported_span(leff, nospans, deck_em * 1000000000.0#, deck_ix / 1000000000000.0#, gamma_G, gamma_Q, Gk1a_sup, Qk1a, Qk1b, Qk1c, Mss1, Mss2, Rss1, Rss2, def_ULS)

            'convert to SI
            Map = Math.Max(Mss1, Mss2) / 1000.0#
            RLP = Math.Max(Rss1, Rss2) / 1000.0#

        ElseIf (nospans >= 2) Then
            ' Holds the pd returned by each of the five arrangements. The array is sorted
            ' afterwards so that its last element is the largest.
            Dim pd_inc(4) As Double

            'Find the max ponding depth from the load arrangements, then evaluate the envelope of forces

            'load arrangement 1: maximum sagging bending moment in 1st span
            span1loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
            ' Arrangement 1: factored span 1 carries permanent load plus Qk1b and Qk1c, while the
            ' other spans carry permanent load only. The SLS loads repeat the same pattern
            ' unfactored, and Qk1a acts as the patch.
            span2loadULS = gamma_G * Gk1a_sup
            span3loadULS = gamma_G * Gk1a_sup
            patchloadULS = gamma_Q * Qk1a
            span1loadSLS = Gk1a_sup + Qk1b + Qk1c
            span2loadSLS = Gk1a_sup
            span3loadSLS = Gk1a_sup
            patchloadSLS = Qk1a

            'patch load over the sagging BM region of the first span
            If SPAN_1 > 3.0 Then
                ' A 3 m patch is centred at midspan when the span exceeds 3 m; otherwise the patch
                ' covers the whole span. Example: SPAN_1 5 gives a patch from 1.0 to 4.0.
                patchloadstart = SPAN_1 * 0.5 - 1.5
                patchloadend = SPAN_1 * 0.5 + 1.5
            Else
                patchloadstart = 0.0
                patchloadend = SPAN_1
            End If

            ' Two spans go to the double-span routine and three spans to the triple-span one. pd
            ' is overwritten by each call, so it is copied straight afterwards.
            If nospans = 2 Then
                IEM_double_span(SPAN_1, SPAN_2, span1loadULS, span2loadULS, patchloadULS, span1loadSLS, span2loadSLS, patchloadSLS, patchloadstart, patchloadend, loc_pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, Map1, Man1, VaM1, Va1, Ra1, xmPindx1, xmP1, ManW1, VaW1, RaW1, VaMW1, ManSLS1, VaSLS1, version)
            Else
                IEM_triple_span(SPAN_1, SPAN_2, SPAN_3, span1loadULS, span2loadULS, span3loadULS, patchloadULS, span1loadSLS, span2loadSLS, span3loadSLS, patchloadSLS, patchloadstart, patchloadend, loc_pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, Map1, Man1, VaM1, Va1, Ra1, xmPindx1, xmP1, ManW1, VaW1, RaW1, VaMW1, ManSLS1, VaSLS1, version)
            End If

            ' Copy pd before the next arrangement overwrites it.
            pd_inc(0) = pd

            'load arrangement 2: patch load next to the internal support
            span1loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
            span2loadULS = gamma_G * Gk1a_sup
            span3loadULS = gamma_G * Gk1a_sup
            patchloadULS = gamma_Q * Qk1a
            span1loadSLS = Gk1a_sup + Qk1b + Qk1c
            span2loadSLS = Gk1a_sup
            span3loadSLS = Gk1a_sup
            patchloadSLS = Qk1a

            If SPAN_1 > 3.0 Then
                ' Arrangement 2: a patch on the last 3 m of span 1, ending at the internal
                ' support. Example: SPAN_1 5 gives 2.0 to 5.0.
                patchloadstart = SPAN_1 - 3.0
                patchloadend = SPAN_1
            Else
                patchloadstart = 0.0
                patchloadend = SPAN_1
            End If

            If nospans = 2 Then
                IEM_double_span(SPAN_1, SPAN_2, span1loadULS, span2loadULS, patchloadULS, span1loadSLS, span2loadSLS, patchloadSLS, patchloadstart, patchloadend, loc_pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, Map2, Man2, VaM2, Va2, Ra2, xmPindx2, xmP2, ManW2, VaW2, RaW2, VaMW2, ManSLS2, VaSLS2, version)
            Else
                IEM_triple_span(SPAN_1, SPAN_2, SPAN_3, span1loadULS, span2loadULS, span3loadULS, patchloadULS, span1loadSLS, span2loadSLS, span3loadSLS, patchloadSLS, patchloadstart, patchloadend, loc_pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, Map2, Man2, VaM2, Va2, Ra2, xmPindx2, xmP2, ManW2, VaW2, RaW2, VaMW2, ManSLS2, VaSLS2, version)
            End If

            ' Copy pd before the next arrangement overwrites it.
            pd_inc(1) = pd

            'load arrangement 3: patch load next to the end support
            span1loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
            span2loadULS = gamma_G * Gk1a_sup
            span3loadULS = gamma_G * Gk1a_sup
            patchloadULS = gamma_Q * Qk1a
            span1loadSLS = Gk1a_sup + Qk1b + Qk1c
            span2loadSLS = Gk1a_sup
            span3loadSLS = Gk1a_sup
            patchloadSLS = Qk1a

            If SPAN_1 > 3.0 Then
                ' Arrangement 3: a patch on the first 3 m from the end support.
                patchloadstart = 0.0
                patchloadend = 3.0
            Else
                patchloadstart = 0.0
                patchloadend = SPAN_1
            End If

            If nospans = 2 Then
                IEM_double_span(SPAN_1, SPAN_2, span1loadULS, span2loadULS, patchloadULS, span1loadSLS, span2loadSLS, patchloadSLS, patchloadstart, patchloadend, loc_pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, Map3, Man3, VaM3, Va3, Ra3, xmPindx3, xmP3, ManW3, VaW3, RaW3, VaMW3, ManSLS3, VaSLS3, version)
            Else
                IEM_triple_span(SPAN_1, SPAN_2, SPAN_3, span1loadULS, span2loadULS, span3loadULS, patchloadULS, span1loadSLS, span2loadSLS, span3loadSLS, patchloadSLS, patchloadstart, patchloadend, loc_pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, Map3, Man3, VaM3, Va3, Ra3, xmPindx3, xmP3, ManW3, VaW3, RaW3, VaMW3, ManSLS3, VaSLS3, version)
            End If

            ' Copy pd before the next arrangement overwrites it.
            pd_inc(2) = pd

            'load arrangement 4: maximum hogging reaction at the internal support
            span1loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
            ' Arrangements 4 and 5 also load span 2 with the variable loads, while span 3 keeps
            ' permanent load only.
            span2loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
            span3loadULS = gamma_G * Gk1a_sup
            patchloadULS = gamma_Q * Qk1a
            span1loadSLS = Gk1a_sup + Qk1b + Qk1c
            span2loadSLS = Gk1a_sup + Qk1b + Qk1c
            span3loadSLS = Gk1a_sup
            patchloadSLS = Qk1a

            'patch load centred over the second support
            If (SPAN_1 >= 1.5 And SPAN_2 >= 1.5) Then
                ' Arrangement 4: a patch of up to 3 m centred on the internal support at x =
                ' SPAN_1, cut back at the end support or at the end of span 2. Example: SPAN_1 1.2
                ' and SPAN_2 4 take the second branch, giving 0 to 2.7. A span of exactly 1.5
                ' meets the first test, which is checked first.
                patchloadstart = SPAN_1 - 1.5
                patchloadend = SPAN_1 + 1.5
            ElseIf (SPAN_1 <= 1.5 And SPAN_2 >= 1.5) Then
                patchloadstart = 0.0
                patchloadend = SPAN_1 + 1.5
            ElseIf (SPAN_1 >= 1.5 And SPAN_2 <= 1.5) Then
                patchloadstart = SPAN_1 - 1.5
                patchloadend = SPAN_1 + SPAN_2
            ElseIf (SPAN_1 < 1.5 And SPAN_2 < 1.5) Then
                patchloadstart = 0.0
                patchloadend = SPAN_1 + SPAN_2
            End If

            If nospans = 2 Then
                IEM_double_span(SPAN_1, SPAN_2, span1loadULS, span2loadULS, patchloadULS, span1loadSLS, span2loadSLS, patchloadSLS, patchloadstart, patchloadend, loc_pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, Map4, Man4, VaM4, Va4, Ra4, xmPindx4, xmP4, ManW4, VaW4, RaW4, VaMW4, ManSLS4, VaSLS4, version)
            Else
                IEM_triple_span(SPAN_1, SPAN_2, SPAN_3, span1loadULS, span2loadULS, span3loadULS, patchloadULS, span1loadSLS, span2loadSLS, span3loadSLS, patchloadSLS, patchloadstart, patchloadend, loc_pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, Map4, Man4, VaM4, Va4, Ra4, xmPindx4, xmP4, ManW4, VaW4, RaW4, VaMW4, ManSLS4, VaSLS4, version)
            End If
            ' Copy pd before the next arrangement overwrites it.
            pd_inc(3) = pd

            'load arrangement 5: both spans loaded, patch load in the middle of 1st span
            span1loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
            span2loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
            span3loadULS = gamma_G * Gk1a_sup
            patchloadULS = gamma_Q * Qk1a
            span1loadSLS = Gk1a_sup + Qk1b + Qk1c
            span2loadSLS = Gk1a_sup + Qk1b + Qk1c
            span3loadSLS = Gk1a_sup
            patchloadSLS = Qk1a

            If SPAN_1 > 3.0 Then
                ' Arrangement 5 uses the same midspan patch as arrangement 1, but with span 2 also
                ' fully loaded.
                patchloadstart = SPAN_1 * 0.5 - 1.5
                patchloadend = SPAN_1 * 0.5 + 1.5
            Else
                patchloadstart = 0.0
                patchloadend = SPAN_1
            End If

            If nospans = 2 Then
                IEM_double_span(SPAN_1, SPAN_2, span1loadULS, span2loadULS, patchloadULS, span1loadSLS, span2loadSLS, patchloadSLS, patchloadstart, patchloadend, loc_pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, Map5, Man5, VaM5, Va5, Ra5, xmPindx5, xmP5, ManW5, VaW5, RaW5, VaMW5, ManSLS5, VaSLS5, version)
            Else
                IEM_triple_span(SPAN_1, SPAN_2, SPAN_3, span1loadULS, span2loadULS, span3loadULS, patchloadULS, span1loadSLS, span2loadSLS, span3loadSLS, patchloadSLS, patchloadstart, patchloadend, loc_pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, Map5, Man5, VaM5, Va5, Ra5, xmPindx5, xmP5, ManW5, VaW5, RaW5, VaMW5, ManSLS5, VaSLS5, version)
            End If

            pd_inc(4) = pd

            ' Ascending sort, so pd_inc(4) is the largest of the five depths.
            Array.Sort(pd_inc)

            pd_max = pd_inc(4)

            'evaluate forces form max values
            'note used VaMW and VaW from maximum positive Mapn because -ve VaMW implies 
            'membrane forces in developing which will be ignored by assuming single span SLS case
            'therefore we take the minimum +ve VaMW which conssider full membrane forces needed for SLS

            IEM_evaluate_envelope_forces(Map1:=Map1, Man1:=Man1, ManW1:=ManW1, Va1:=Va1, VaM1:=VaM1, VaW1:=VaW1, Ra1:=Ra1, xmP1:=xmP1, RaW1:=RaW1, VaMW1:=VaMW1, ManSLS1:=ManSLS1, VaSLS1:=VaSLS1,
                                         Map2:=Map2, Man2:=Man2, ManW2:=ManW2, Va2:=Va2, VaM2:=VaM2, VaW2:=VaW2, Ra2:=Ra2, xmP2:=xmP2, RaW2:=RaW2, VaMW2:=VaMW2, ManSLS2:=ManSLS2, VaSLS2:=VaSLS2,
                                         Map3:=Map3, Man3:=Man3, ManW3:=ManW3, Va3:=Va3, VaM3:=VaM3, VaW3:=VaW3, Ra3:=Ra3, xmP3:=xmP3, RaW3:=RaW3, VaMW3:=VaMW3, ManSLS3:=ManSLS3, VaSLS3:=VaSLS3,
                                         Map4:=Map4, Man4:=Man4, ManW4:=ManW4, Va4:=Va4, VaM4:=VaM4, VaW4:=VaW4, Ra4:=Ra4, xmP4:=xmP4, RaW4:=RaW4, VaMW4:=VaMW4, ManSLS4:=ManSLS4, VaSLS4:=VaSLS4,
                                         Map5:=Map5, Man5:=Man5, ManW5:=ManW5, Va5:=Va5, VaM5:=VaM5, VaW5:=VaW5, Ra5:=Ra5, xmP5:=xmP5, RaW5:=RaW5, VaMW5:=VaMW5, ManSLS5:=ManSLS5, VaSLS5:=VaSLS5,
                                         Map:=Map, RLP:=RLP, xmP:=xmP, ManW:=ManW, Mapn:=Mapn, RLM:=RLM, VaW:=VaW, VaMW:=VaMW, VaWMaxReac:=VaWMaxReac, ManWMaxReac:=ManWMaxReac, VaMWMaxReac:=VaMWMaxReac, VaMMaxOverallShear:=VaMMaxOverallShear, VAMWMaxIntermShear:=VAMWMaxIntermShear, ManWMaxIntermShear:=ManWMaxIntermShear, ManSLS:=ManSLS, VaSLSMaxHog:=VaSLSMaxHog, VaSLS:=VaSLS,
                                        ManSLSMaxReac:=ManSLSMaxReac, Rmax:=Rmax)

            'convert to SI
            Map = Math.Abs(Map) / 1000.0#
            ' All envelope values are returned as magnitudes scaled from N back to kN, so the
            ' solver's signs are dropped.
            RLP = Math.Abs(RLP) / 1000.0#

            ManW = Math.Abs(ManW) / 1000.0#

            Mapn = Math.Abs(Mapn) / 1000.0#
            RLM = Math.Abs(RLM) / 1000.0#

            VaW = Math.Abs(VaW) / 1000.0#
            VaMW = Math.Abs(VaMW) / 1000.0#

            VaWMaxReac = Math.Abs(VaWMaxReac) / 1000.0#
            ManWMaxReac = Math.Abs(ManWMaxReac) / 1000.0#
            VaMWMaxReac = Math.Abs(VaMWMaxReac) / 1000.0#

            VaMMaxOverallShear = Math.Abs(VaMMaxOverallShear) / 1000.0#

            VAMWMaxIntermShear = Math.Abs(VAMWMaxIntermShear) / 1000.0#
            ManWMaxIntermShear = Math.Abs(ManWMaxIntermShear) / 1000.0#

            ManSLS = Math.Abs(ManSLS) / 1000.0#
            VaSLSMaxHog = Math.Abs(VaSLSMaxHog) / 1000.0#
            VaSLS = Math.Abs(VaSLS) / 1000.0#
            ManSLSMaxReac = Math.Abs(ManSLSMaxReac) / 1000.0#
            ' Magnitude taken after scaling, which gives the same result as for the other values.
            Rmax = Math.Abs(Rmax / 1000.0#)

            'extra code added to evaluate the reaction at central support for Unequal span
            If is_unequal_span_situation = True Then
                ' Unequal two-span check: span 1 is factored with a midspan patch, and span 2
                ' carries unfactored permanent load only.
                span1loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
                span2loadULS = Gk1a_sup
                patchloadULS = gamma_Q * Qk1a
                patchloadstart = SPAN_1 * 0.5 - 1.5
                patchloadend = SPAN_1 * 0.5 + 1.5

                double_equal_span.main(0.0, SPAN_1, SPAN_2, 0.0, span1loadULS, span2loadULS, patchloadULS, patchloadstart, patchloadend, unfactored_cdefl, shear_diagram, moment_diagram)

                'taken vertical reaction as -ve or 0 if +ve ie +ve=0 or -ve stay -ve
                CurCount = shear_diagram.Length - 2
                If shear_diagram(CurCount) < 0 Then
                    RcUP = shear_diagram(CurCount)
                Else
                    RcUP = 0.0
                End If
                RcUP = RcUP / 1000  'convert to SI units kN/m

            End If

        End If
    End Sub

    ''' <summary>
    ''' Reduces the five arrangement results to an envelope. Each governing quantity is picked by
    ''' MIN5 or MAX5, which receive xc_max first, and the Select that follows reads xc_max as the
    ''' arrangement number (1 to 5) to copy companion values from that same arrangement. xc_max is
    ''' overwritten by every call, so each group of companions follows the quantity picked just
    ''' before it. Example: ManW1..5 = 10, 12, 9, 15, 11 give ManW 15 from arrangement 4, so Mapn,
    ''' RLM, VaW and VaMW come from arrangement 4.
    ''' </summary>
    Public Sub IEM_evaluate_envelope_forces(ByVal Map1 As Double, ByVal Man1 As Double, ByVal ManW1 As Double, ByVal Va1 As Double, ByVal VaM1 As Double, ByVal VaW1 As Double, ByVal Ra1 As Double, ByVal xmP1 As Double, ByVal RaW1 As Double, ByVal VaMW1 As Double, ByVal ManSLS1 As Double, ByVal VaSLS1 As Double,
                                          ByVal Map2 As Double, ByVal Man2 As Double, ByVal ManW2 As Double, ByVal Va2 As Double, ByVal VaM2 As Double, ByVal VaW2 As Double, ByVal Ra2 As Double, ByVal xmP2 As Double, ByVal RaW2 As Double, ByVal VaMW2 As Double, ByVal ManSLS2 As Double, ByVal VaSLS2 As Double,
                                          ByVal Map3 As Double, ByVal Man3 As Double, ByVal ManW3 As Double, ByVal Va3 As Double, ByVal VaM3 As Double, ByVal VaW3 As Double, ByVal Ra3 As Double, ByVal xmP3 As Double, ByVal RaW3 As Double, ByVal VaMW3 As Double, ByVal ManSLS3 As Double, ByVal VaSLS3 As Double,
                                          ByVal Map4 As Double, ByVal Man4 As Double, ByVal ManW4 As Double, ByVal Va4 As Double, ByVal VaM4 As Double, ByVal VaW4 As Double, ByVal Ra4 As Double, ByVal xmP4 As Double, ByVal RaW4 As Double, ByVal VaMW4 As Double, ByVal ManSLS4 As Double, ByVal VaSLS4 As Double,
                                          ByVal Map5 As Double, ByVal Man5 As Double, ByVal ManW5 As Double, ByVal Va5 As Double, ByVal VaM5 As Double, ByVal VaW5 As Double, ByVal Ra5 As Double, ByVal xmP5 As Double, ByVal RaW5 As Double, ByVal VaMW5 As Double, ByVal ManSLS5 As Double, ByVal VaSLS5 As Double,
                                          ByRef Map As Double, ByRef RLP As Double, ByRef xmP As Double, ByRef ManW As Double, ByRef Mapn As Double, ByRef RLM As Double, ByRef VaW As Double, ByRef VaMW As Double, ByRef VaWMaxReac As Double, ByRef ManWMaxReac As Double, ByRef VaMWMaxReac As Double, ByRef VaMMaxOverallShear As Double, ByRef VAMWMaxIntermShear As Double, ByRef ManWMaxIntermShear As Double, ByRef ManSLS As Double, ByRef VaSLSMaxHog As Double, ByRef VaSLS As Double, ByRef ManSLSMaxReac As Double, ByRef Rmax As Double)

        Dim xc_max As Integer
        Dim utils As New lorvara_cls_utils

        ' Sagging moments are negative, so the minimum is the largest sagging moment; RLP and xmP
        ' are taken from that arrangement.
        Map = utils.MIN5(xc_max, Map1, Map2, Map3, Map4, Map5)

        Select Case xc_max
            Case 1
                RLP = Ra1
                xmP = xmP1
            Case 2
                RLP = Ra2
                xmP = xmP2
            Case 3
                RLP = Ra3
                xmP = xmP3
            Case 4
                RLP = Ra4
                xmP = xmP4
            Case 5
                RLP = Ra5
                xmP = xmP5
        End Select

        ' Largest first-support reaction. This call also changes xc_max, but ManW below resets it
        ' before the next Select reads it.
        Rmax = utils.MAX5(xc_max, Ra1, Ra2, Ra3, Ra4, Ra5)


        ManW = utils.MAX5(xc_max, ManW1, ManW2, ManW3, ManW4, ManW5)

        ' Mapn is the sagging moment that goes with the worst hogging ManW, not the worst sagging
        ' moment overall.
        Select Case xc_max
            Case 1
                Mapn = Map1
                RLM = RaW1
                VaW = VaW1
                VaMW = VaMW1

            Case 2
                Mapn = Map2
                RLM = RaW2
                VaW = VaW2
                VaMW = VaMW2

            Case 3
                Mapn = Map3
                RLM = RaW3
                VaW = VaW3
                VaMW = VaMW3

            Case 4
                Mapn = Map4
                RLM = RaW4
                VaW = VaW4
                VaMW = VaMW4

            Case 5
                Mapn = Map5
                RLM = RaW5
                VaW = VaW5
                VaMW = VaMW5

        End Select

        ' The arrangement with the largest VaW supplies ManWMaxReac and VaMWMaxReac.
        VaWMaxReac = utils.MAX5(xc_max, VaW1, VaW2, VaW3, VaW4, VaW5)

        Select Case xc_max
            Case 1
                ManWMaxReac = ManW1
                VaMWMaxReac = VaMW1

            Case 2
                ManWMaxReac = ManW2
                VaMWMaxReac = VaMW2

            Case 3
                ManWMaxReac = ManW3
                VaMWMaxReac = VaMW3

            Case 4
                ManWMaxReac = ManW4
                VaMWMaxReac = VaMW4

            Case 5
                ManWMaxReac = ManW5
                VaMWMaxReac = VaMW5

        End Select

        'note same xc_max used
        VaMMaxOverallShear = utils.MAX5(xc_max, VaM1, VaM2, VaM3, VaM4, VaM5)
        ' Overall shear is the larger of the worst shear beside the internal support and the worst
        ' end-reaction magnitude. Ra values are compared as magnitudes because the triple-span
        ' routine leaves Ra signed.
        VaMMaxOverallShear = Math.Max(VaMMaxOverallShear, utils.MAX5(xc_max, Math.Abs(Ra1), Math.Abs(Ra2), Math.Abs(Ra3), Math.Abs(Ra4), Math.Abs(Ra5)))

        ' The arrangement with the largest VaMW supplies the ManW stored as ManWMaxIntermShear.
        VAMWMaxIntermShear = utils.MAX5(xc_max, VaMW1, VaMW2, VaMW3, VaMW4, VaMW5)

        Select Case xc_max
            Case 1
                ManWMaxIntermShear = ManW1
            Case 2
                ManWMaxIntermShear = ManW2
            Case 3
                ManWMaxIntermShear = ManW3
            Case 4
                ManWMaxIntermShear = ManW4
            Case 5
                ManWMaxIntermShear = ManW5
        End Select

        ' Largest SLS hogging moment; its arrangement supplies VaSLSMaxHog.
        ManSLS = utils.MAX5(xc_max, ManSLS1, ManSLS2, ManSLS3, ManSLS4, ManSLS5)

        Select Case xc_max
            Case 1
                VaSLSMaxHog = VaSLS1
            Case 2
                VaSLSMaxHog = VaSLS2
            Case 3
                VaSLSMaxHog = VaSLS3
            Case 4
                VaSLSMaxHog = VaSLS4
            Case 5
                VaSLSMaxHog = VaSLS5
        End Select

        ' Largest SLS support shear; its arrangement supplies ManSLSMaxReac.
        VaSLS = utils.MAX5(xc_max, VaSLS1, VaSLS2, VaSLS3, VaSLS4, VaSLS5)

        Select Case xc_max
            Case 1
                ManSLSMaxReac = ManSLS1
            Case 2
                ManSLSMaxReac = ManSLS2
            Case 3
                ManSLSMaxReac = ManSLS3
            Case 4
                ManSLSMaxReac = ManSLS4
            Case 5
                ManSLSMaxReac = ManSLS5
        End Select

    End Sub

    ''' <summary>
    ''' Prop reaction and prop-stage deflection for one deck bay. One prop gives zero deflection and
    ''' a reaction factor of 1.1 with three or more spans, or 1.25 otherwise. Two props pass defC
    ''' through and use 1.1, and any other prop count gives zero for both. Example: loads 2.4 + 0.1
    ''' + 0.3 = 2.8 over Lp 3, with one prop and two spans, give 1.25 × 2.8 × 3 = 10.5.
    ''' </summary>
    Public Sub getPropForces(ByVal nospans As Integer, ByVal beam_span As Single, ByVal lLoad_dlc As Single, ByVal lLoad_reinft As Single, ByVal lLoad_dld As Single, ByVal deck_prop As Integer, ByVal defC As Single, ByRef CS_defP As Single, ByRef CS_Vpr As Single)
        Dim Lp As Single

        Lp = beam_span
        If deck_prop = 1 Then
            CS_defP = 0.0#  'defP should be zero for unpropped case
            If nospans >= 3 Then
                CS_Vpr = 1.1 * (lLoad_dlc + lLoad_reinft + lLoad_dld) * Lp

            Else
                CS_Vpr = 1.25 * (lLoad_dlc + lLoad_reinft + lLoad_dld) * Lp

            End If
        ElseIf (deck_prop = 2) Then
            CS_defP = defC
            CS_Vpr = 1.1 * (lLoad_dlc + lLoad_reinft + lLoad_dld) * Lp

        Else
            CS_defP = 0.0#
            CS_Vpr = 0.0#
        End If

    End Sub

    ''' <summary>
    ''' Construction-stage forces from global project state. It derives the deck effective span,
    ''' factors the loads and writes moments, shears, deflection and prop values into CS. Unequal
    ''' two-span layouts go to calcUnequalSpans, and equal layouts use fixed coefficients per number
    ''' of deck spans. For two spans with IEM on, calcDoubleEqual writes CS instead, and
    ''' calcDoubleEqual itself calls this method again on its first run.
    ''' </summary>
    Public Sub calcCSForces()
        Dim clearSpan As Single
        Dim def As Single
        Dim def_hogging_incl_pond As Single
        Dim load_q As Single
        Dim load_U1 As Single
        Dim load_conc As Single
        Dim c_L As Single
        Dim Leff As Single
        Dim Man As Single
        Dim Map_udl As Single
        Dim Map_patch As Single
        Dim Map As Single
        Dim c_n As Single
        Dim RLM, RLP As Single
        Dim RcUP As Single
        Dim W_rooflane_perunitarea As Single
        Dim Va As Single
        Dim Va_udl As Single
        Dim Va_patch As Single
        Dim VaM As Single
        Dim w_hogging As Single
        Dim W_deep_deck As Single
        Dim load_plg As Single
        Dim plg As Single
        Dim xmP As Single
        Dim CS_defP, CS_Vpr As Single

        ' Same clear-span and effective-span rules as calcCSLeff, applied to the global span, deck
        ' and widths, and stored back on Deck.
        If Deck.Prop = 0 Then
            clearSpan = modGLB.SPAN - SupWidth / 1000
        Else
            clearSpan = modGLB.SPAN / (Deck.Prop + 1) - (SupWidth + propWidth) / 2 / 1000
        End If

        If typeofdeck = typeofdeck_index.Deep_Deck Then
            Leff = Math.Min(modGLB.SPAN / (Deck.Prop + 1), clearSpan + Deck.bearingW / 1000)
        Else
            Leff = Math.Min(modGLB.SPAN / (Deck.Prop + 1), clearSpan + Deck.h / 1000)
        End If

        Deck.Leff = Leff
        Deck.clearSpan = clearSpan

        c_L = Deck.Leff
        c_n = (Deck.Prop + 1) * SpanType
        'All loadings per m already calculated for UDL in user units
        GetFactoredLoad_UDL(load_U1, load_q, load_conc, W_rooflane_perunitarea)
        ' The four-argument overload returns the factored dld, dlc, ilc and reinforcement loads
        ' into load_U1, load_q, load_conc and W_rooflane_perunitarea, in that order. CS.udlT is
        ' their sum.
        CS.udlT = load_U1 + load_q + load_conc + W_rooflane_perunitarea
        ' Only a double or continuous layout whose two spans differ by more than 0.01 takes the
        ' unequal-span solution.
        If SpanType = spanType_index.stDOUBLEorCONTINUOUS And Math.Abs(SPAN1 - SPAN2) > 0.01 Then

            'find the mapn, man & va from span 1
            w_hogging = load_conc + load_q + load_U1
            ' The second-span load for the hogging case takes a third of load_conc, and the
            ' second-span load for sagging, load_plg, is load_U1 alone.
            W_deep_deck = load_conc / 3 + load_q + load_U1
            load_plg = load_U1

            ' The outputs map by position: Msag to Map, Mhog to Man, MaPn to plg, defC_max to def,
            ' Ras to RLP, Rah to RLM, Rbh to Va and xc_max to xmP.
            calcUnequalSpans(w_hogging, W_deep_deck, load_plg, Map, Man, plg, def, RLP, RLM, Va, VaM, xmP, RcUP)

            CS.Map = Map
            CS.MaPn = plg
            CS.Man = Man
            CS.Va = Va
            CS.def = def
            CS.RLM = RLM
            CS.RLP = RLP
            CS.VaM = Math.Abs(VaM)      'diagram is in -ve region therefore used -ve
            CS.xmP = xmP
            CS.RcUP = RcUP
            ' Prop deflection and prop reaction are set to zero for unequal spans; getPropForces
            ' is not called on this path.
            CS.defP = 0.0#
            CS.Vpr = 0.0#

        Else

            'solving only for the equal span iem or glm calcs needed
            '===================================


            If c_n >= 3 Then
                ' Three or more deck spans. Coefficients are per unit length: moments are
                ' multiplied by c_L² below, shears by c_L, and def by c_L·(c_L·1000)³/(Em·Ix).
                ' load_conc enters plg, Man and Va at a third of its value.
                Map = 0.08 * load_U1 + (0.094) * (load_q + W_rooflane_perunitarea + load_conc)
                plg = 0.08 * load_U1 + (0.073) * (load_q + W_rooflane_perunitarea) + 0.261 * load_conc / 3
                Man = 0.1 * load_U1 + (0.117) * (load_q + W_rooflane_perunitarea) + 0.25 * load_conc / 3
                Va = 1.1 * load_U1 + 1.2 * (load_q + W_rooflane_perunitarea) + 2.5 * load_conc / 3
                def = 0.0069 * (lLoad.dlc + lLoad.dld + lLoad.reinft)
                def_hogging_incl_pond = 0.0069 * (lLoad.dlc_SuperPonding + lLoad.dld + lLoad.reinft)
            ElseIf c_n = 2 Then
                ' Two deck spans: the same scheme with the two-span coefficients.
                Map = 0.07 * load_U1 + (0.096) * (load_q + W_rooflane_perunitarea + load_conc)
                plg = 0.07 * load_U1 + (0.07) * (load_q + W_rooflane_perunitarea) + 0.262 * load_conc / 3
                Man = 0.125 * load_U1 + (0.125) * (load_q + W_rooflane_perunitarea) + 0.25 * load_conc / 3
                Va = 1.25 * load_U1 + 1.25 * (load_q + W_rooflane_perunitarea) + 2.5 * load_conc / 3
                def = 0.0054 * (lLoad.dlc + lLoad.dld + lLoad.reinft)
                def_hogging_incl_pond = 0.0054 * (lLoad.dlc_SuperPonding + lLoad.dld + lLoad.reinft)

                ' With IEM on, calcDoubleEqual writes CS directly, and the coefficient results
                ' below are not copied over it.
                If AnOptions.IEMflag = True Then
                    'solve the double equal span iteratively for the hogging forces
                    calcDoubleEqual(c_L, load_U1, load_q, load_conc)
                End If

            Else
                ' Single span over 3 m: half the concrete load acts as a UDL and half as a patch,
                ' with the moment and shear parts added. Example: c_L 4 and load_conc 2 give
                ' Map_patch = 1.5 × 1 / 2 / 4 × (1 − 0.375) ≈ 0.117, which is later multiplied by
                ' c_L² like the UDL part.
                If c_L > 3 Then
                    'half of the concrete load acts as a patch load over the middle of the span
                    Map_udl = 0.125 * (load_U1 + load_q + W_rooflane_perunitarea + load_conc / 2)
                    Map_patch = 1.5 * (load_conc / 2) / 2 / c_L * (1 - 1.5 / c_L)
                    Va_udl = 0.5 * (load_U1 + load_q + W_rooflane_perunitarea + load_conc / 2)
                    Va_patch = 1.5 * (load_conc / 2) / c_L
                    Map = Map_udl + Map_patch
                    Man = 0
                    Va = Va_udl + Va_patch
                Else
                    ' Span of 3 m or less: all loads act as one UDL.
                    Map = (0.125 * (load_U1 + load_q + W_rooflane_perunitarea + load_conc))
                    Man = 0
                    Va = (0.5 * (load_U1 + load_q + W_rooflane_perunitarea + load_conc))
                End If
                def = 0.013020833333333334 * (lLoad.dlc + lLoad.dld + lLoad.reinft)
                def_hogging_incl_pond = 0.013020833333333334 * (lLoad.dlc_SuperPonding + lLoad.dld + lLoad.reinft)
            End If

            ' def here is still the coefficient from the table, not the scaled deflection, and c_n
            ' is the number of deck spans. With two props, CS.defP therefore receives that
            ' coefficient.
            getPropForces(c_n, c_L, lLoad.dlc, lLoad.reinft, lLoad.dld, Deck.Prop, def, CS_defP, CS_Vpr)
            CS.defP = CS_defP
            CS.Vpr = CS_Vpr
            ' For two spans, the coefficient results are written only when calcDoubleEqual did not
            ' run. Inside this Else the unequal-span test is already false, so the condition comes
            ' down to AnOptions.IEMflag.
            If c_n = 2 Then
                If Not (SpanType = spanType_index.stDOUBLEorCONTINUOUS And Math.Abs(SPAN1 - SPAN2) > 0.01) And AnOptions.IEMflag Then
                    'forces already set by calcDoubleEqual
                Else
                    CS.Map = Map * c_L ^ 2 * 1
                    CS.MaPn = plg * c_L ^ 2 * 1
                    CS.Man = Man * c_L ^ 2 * 1
                    CS.Va = Va * c_L * 1
                    ' Example: def 0.01, c_L 3, Em 210 and Ix 1e6 give 0.01 × 3 × 3000³ / 210 /
                    ' 1e6 ≈ 3.86.
                    CS.def = def * c_L * (c_L * 1000) ^ 3 / Deck.Em / Deck.Ix
                    CS.VaM = VaM
                End If

            Else
                CS.Map = Map * c_L ^ 2 * 1
                CS.MaPn = plg * c_L ^ 2 * 1
                CS.Man = Man * c_L ^ 2 * 1
                CS.Va = Va * c_L * 1
                CS.def = def * c_L * (c_L * 1000) ^ 3 / Deck.Em / Deck.Ix
                CS.VaM = VaM
            End If

            ' Runs only on the equal-span path; the unequal path finishes without it.
            RedistributeBM_for_BMcheck()

        End If

    End Sub

#Region "CALCULATION OF MAXIMUM VALUES & UTILITY FUNCTIONS"

    ''' <summary>
    ''' Moment and shear along a simply supported span L under a load that starts at xa and runs to
    ''' the right support, varying linearly from wa to wb. Results at nPoints equally spaced
    ''' positions go into tM and tV, indexed from 1. A load that ends before the right support is
    ''' made by calling this again with the negated load from its end point, as calcNSForces does.
    ''' </summary>
    Public Sub calcMV_Trap(ByRef Ma As Single, ByRef Mb As Single, ByRef Ra As Single, ByRef Rb As Single, ByRef xa As Single, ByRef xb As Single, ByRef wa As Single, ByRef wb As Single, ByRef Position() As Single, ByRef tM() As Single, ByRef tV() As Single, ByRef np As Single, ByRef beb As Single, ByRef ber As Single, ByRef L As Single)
        Dim dx As Single
        Dim tv1, tv2 As Single
        Dim i As Single
        Dim sign_zero_point As Single
        Dim zeropoint As Single
        Dim zeropoint_arr As Single
        Dim B As String
        Dim xo As Single
        Dim xs As Single

        B = ""
        ReDim tM(nPoints)
        ReDim tV(nPoints)
        ' Ra is the left reaction from moments about the right support: the uniform part
        ' wa(L−xa)²/(2L) plus the triangular part (wb−wa)(L−xa)²/(6L). Rb is the total load minus
        ' Ra. Example: L 4, xa 0 and wa = wb = 5 give Ra 10 and Rb 10.
        Ra = wa / 2 / L * (L - xa) ^ 2 + ((wb - wa) / 6 / L * (L - xa) ^ 2)
        Rb = (wa + wb) / 2 * (L - xa) - Ra
        dx = L / (nPoints - 1)
        zeropoint = 0
        zeropoint_arr = 0
        For i = 1 To nPoints
            xo = dx * (i - 1)

            ' Macaulay terms vanish left of xa, so there the shear is Ra and the moment Ra·x.
            tV(i) = Ra - wa * delta(xo, xa, 1) - (wb - wa) / 2 / (L - xa) * delta(xo, xa, 2)
            tM(i) = Ra * xo - wa / 2 * delta(xo, xa, 2) - (wb - wa) / 6 / (L - xa) * delta(xo, xa, 3)

            ' Values are multiplied by 1000/ber and 1000/beb; with both widths at 1000, as
            ' calcNSForces uses for UDLs and area loads, the factor is 1.
            tV(i) = tV(i) * 1000 / ber
            tM(i) = tM(i) * 1000 / beb

            ' Until the shear first changes sign, trapezoid areas under the shear diagram are
            ' summed into zeropoint, the moment built up from the left support. On a sign change
            ' the step is split into ten sub-steps. At the first sub-step whose sign differs, half
            ' a sub-step's area is added and zeropoint_arr = −1 stops further accumulation.
            If i > 1 And zeropoint_arr = 0 Then
                If Math.Sign(tV(i)) = Math.Sign(tV(i - 1)) Then
                    zeropoint = zeropoint + ((tV(i) + tV(i - 1)) / 2 * dx)
                Else
                    tv2 = tV(i - 1)
                    For sign_zero_point = 1 To 10
                        xs = xo + dx / 10 * sign_zero_point
                        tv1 = Ra - wa * delta(xs, xa, 1) - (wb - wa) / 2 / (L - xa) * delta(xs, xa, 2)
                        tv1 = tv1 * 1000 / ber
                        If Math.Sign(tv1) = Math.Sign(tv2) Then
                            zeropoint = zeropoint + (((tv1 + tv2) / 2) * dx / 10)
                            tv2 = tv1
                        Else
                            tv1 = tv2
                            zeropoint = zeropoint + ((tv1 + tv2) / 2 * dx / 20)
                            zeropoint_arr = -1
                            Exit For
                        End If
                    Next
                End If
            End If
            B = B + CStr(tM(i)) + vbLf
        Next
        ' Reactions are scaled by the same shear-width factor as tV.
        Ra = Ra * 1000 / ber
        Rb = Rb * 1000 / ber
        ' The area accumulated up to zero shear is added to the shared NS.Av, so calls for several
        ' loads sum their contributions. calcNSForces resets NS.Av to 0 before the first call.
        NS.Av = NS.Av + zeropoint
    End Sub


    ''' <summary>
    ''' Normal-stage bending moments, shears and deflections along the slab. With UDLs only, it uses
    ''' closed-form simple-span values. With partial area loads (ALR) or line loads (ALL), it builds
    ''' the diagrams point by point by superposition and takes maxima with FindMax. The ByRef arrays
    ''' return the running moment, shear and deflection sums; other results go to NS, Slab, Deck and
    ''' Fire.
    ''' </summary>
    Public Sub calcNSForces(ByRef Msum() As Single, ByRef Vsum() As Single, ByRef Defisum() As Single, ByRef DefAsum() As Single)
        Dim max_value, max_pos, def_max As Single
        Dim f_dld, f_dlc, f_ilo, f_ilp, f_scs, f_sfi, f_ssd, f_reinf As Single
        Dim Ixu, Ixc, Ix_mean, ix_2, vEdeck, dsh, ix_3, ke, Ix_Long As Single
        Dim Ma, Mb, Ra_t, Rb_t, R_left, R_right, kfac As Single
        Dim load_total, load_w, load_b, load_a, load_x, load_width, load_length As Single
        Dim beb, ber, x_start, x_end As Single
        Dim slab_h, deck_h As Single
        Dim clearSpan, Leff_N, Leff As Single
        Dim fac_psi, fac, def_fac As Single
        Dim unequal_deck_index As Single
        Dim Map_coef, Man_coef, Va_coef, def_coef, defA_coef, defD_coef As Single
        Dim w_udl, w_SLW, W_total, w_L, w_S, w_D As Single
        Dim Qtype As String
        Dim i As Single
        Dim DefDsum() As Single
        Dim Maz() As Single
        Dim xa() As Single
        Dim tDef() As Single

        Dim np As Single = nPoints
        fac = 1

        ' All arrays are indexed from 1 to np; element 0 is not used.
        Dim tM_temp(np) As Single
        Dim tV_temp(np) As Single
        ReDim tDef(np)
        ReDim xa(np)
        ReDim Msum(np)
        ReDim Vsum(np)
        ReDim Defisum(np)
        ReDim DefAsum(np)
        ReDim DefDsum(np)
        ReDim Maz(np)

        ' Same effective-span rule as calcNSLeff, applied to the global SPAN and stored on Slab.
        clearSpan = SPAN - SupWidth / 1000
        If typeofdeck = typeofdeck_index.Deep_Deck Then
            Leff_N = Math.Min(modGLB.SPAN, clearSpan + Deck.bearingW / 1000)
        Else
            Leff_N = Math.Min(modGLB.SPAN, clearSpan + Slab.h / 1000 - Deck.yp / 1000)
        End If
        Slab.Leff = Leff_N
        Slab.clearSpan = clearSpan
        Leff = Slab.Leff

        'dead loads for the fire cases
        If curProject.icode = design_code.BS5950 Then
            ' Fire load: FIL1 is the Fire.Pro share of lLoad.ilo times the code's fire or psi
            ' factor; FIL2 is the remaining share of ilo plus all of ilp, unfactored. Example:
            ' Fire.Pro 0.6, ilo 5, ilp 1 and factor 0.5 give FIL1 1.5, FIL2 3.0 and FIL 4.5.
            FIL1 = UKpsf.Fire * Fire.Pro * lLoad.ilo
        Else
            FIL1 = Europsf.psi * Fire.Pro * lLoad.ilo
        End If
        FIL2 = (1 - Fire.Pro) * lLoad.ilo + lLoad.ilp
        FIL = FIL1 + FIL2

        'SLW stands for dead load & super imposed dead load
        w_SLW = lLoad.dld + lLoad.dlc_SuperPonding * Slab.rhoD / Slab.rhoW + lLoad.reinft + lLoad.scs + lLoad.sfi + lLoad.ssd
        ' W_total is the fire-case load; UpdateForces later scales the UDL moment by W_total /
        ' w_udl for the fire moment sum. The concrete term in w_SLW is the ponding concrete load
        ' times Slab.rhoD / Slab.rhoW.
        W_total = FIL + w_SLW

        Fire.FIL1 = FIL1
        Fire.FIL2 = FIL2
        Fire.SLW = w_SLW

        For i = 1 To np
            Msum(i) = 0
            Vsum(i) = 0
            Maz(i) = 0
            Defisum(i) = 0
            DefAsum(i) = 0
            DefDsum(i) = 0

            ' Positions run from 0 at xa(1) to Leff at xa(np); for example, Leff 4 with np 101
            ' gives steps of 0.04.
            xa(i) = Leff / (np - 1) * (i - 1)
            NS.xi(i) = xa(i)
        Next i

        ' NS.Av collects the shear areas added by each calcMV_Trap call, so it must start at zero.
        NS.Av = 0

        ' Only combination EC_lc1 is used for the strength diagrams here; the BS5950 branch of the
        ' same routine does not look at the combination.
        GetFactoredLoad_UDL(en_load_combination.EC_lc1, f_dld, f_dlc, f_ilo, f_scs, f_sfi, f_ilp, f_ssd, f_reinf)
        w_udl = f_dld + f_dlc + f_reinf + f_ilo + f_ilp + f_scs + f_sfi + f_ssd
        NS.udlT = w_udl

        ' ElasPro is called with modes 1, 2 and 3. Its outputs fill Ixu/Ixc, ix_2/vEdeck (vEdeck
        ' used as dsh for long-term deflection) and ix_3/ke.
        ElasPro(Ixu, Ixc, 1)
        Slab.Ixu = Ixu
        Slab.Ixc = Ixc

        'modified Ix used for deflections = (cracked + uncracked) / 2
        If typeofdeck = typeofdeck_index.Deep_Deck Then
            ' Deep decks use the cracked inertia alone; other decks use the mean of cracked and
            ' uncracked.
            Ix_mean = Ixc
        Else
            Ix_mean = (Ixu + Ixc) / 2
        End If
        Deck.Ix_mean = Ix_mean
        Slab.Ix_mean = Ix_mean

        ElasPro(ix_2, vEdeck, 2)
        dsh = vEdeck
        Deck.Ix_dyn = dsh

        'long term Ix
        ElasPro(ix_3, ke, 3)
        If typeofdeck = typeofdeck_index.Deep_Deck Then
            ' The long-term inertia follows the same deep-deck rule, using ke alone or the mean of
            ' ix_3 and ke.
            Ix_Long = ke
        Else
            Ix_Long = (ix_3 + ke) / 2
        End If
        Deck.Ix_Long = Ix_Long

        If curProject.icode = design_code.BS5950 Then
            ' Share of imposed load counted as long-term in defD: 0.1 under BS5950, Europsf.psiS
            ' otherwise.
            fac_psi = 0.1
        Else
            fac_psi = Europsf.psiS
        End If

        If (NUMALL = 0 And NUMALR = 0) Then
            'uniformly distributed loads only
            Map_coef = 0.125 * w_udl
            ' No partial loads: closed-form simple-span coefficients over the whole Leff. Imposed
            ' and superimposed deflections use Ix_mean, and the long-term deflection uses dsh.
            Man_coef = 0
            Va_coef = 0.5 * w_udl
            def_coef = 0.013020833333333334 * (lLoad.ilo + lLoad.ilp)
            defA_coef = 0.013020833333333334 * (lLoad.scs + lLoad.ssd + lLoad.sfi)
            defD_coef = 0.013020833333333334 * (fac_psi * (lLoad.ilo + lLoad.ilp) + lLoad.dld + lLoad.dlc + lLoad.reinft + lLoad.sfi + lLoad.scs + lLoad.ssd)

            NS.Map = Map_coef * Leff ^ 2 * 1
            NS.Man = Man_coef * Leff ^ 2 * 1
            NS.Va = Va_coef * Leff * 1
            NS.def = def_coef * Leff * (Leff * 1000) ^ 3 / Deck.Em / Ix_mean
            NS.defA = defA_coef * Leff * (Leff * 1000) ^ 3 / Deck.Em / Ix_mean
            NS.defD = defD_coef * Leff * (Leff * 1000) ^ 3 / Deck.Em / dsh
        Else

            ' Index 1 marks the first, UDL call to UpdateForces, which scales the fire sum by
            ' W_total / w_udl. The partial loads use 2 or 3, which scale by 1/fac instead.
            unequal_deck_index = 1
            ber = 1000
            beb = 1000
            x_start = 0
            x_end = Leff

            ' x_start 0 makes the UDL cover the whole span, and ber = beb = 1000 leaves the values
            ' unscaled.
            calcMV_Trap(Ma, Mb, Ra_t, Rb_t, x_start, x_end, w_udl, w_udl, xa, tM_temp, tV_temp, np, beb, ber, Leff)
            UpdateForces(unequal_deck_index, kfac, W_total, w_udl, fac, np, Vsum, Msum, Maz, tM_temp, tV_temp, R_left, R_right, Ra_t, Rb_t)

            'imposed area load
            Qtype = "L"
            w_L = lLoad.ilo + lLoad.ilp
            ' Three deflection sums are built: imposed (L) and superimposed (S) on Ix_mean, and
            ' long-term (D) on dsh. Qtype tells updateDeflection which array to add each one to.
            calcY_Trap(Ma, Mb, x_start, x_end, w_L, w_L, xa, tDef, np, Leff, Ix_mean, beb)
            updateDeflection(np, Qtype, Defisum, tDef, DefAsum, DefDsum)

            'superimposed partition areas
            Qtype = "S"
            w_S = lLoad.scs + lLoad.ssd + lLoad.sfi
            calcY_Trap(Ma, Mb, x_start, x_end, w_S, w_S, xa, tDef, np, Leff, Ix_mean, beb)
            updateDeflection(np, Qtype, Defisum, tDef, DefAsum, DefDsum)

            'long term load
            Qtype = "D"
            w_D = fac_psi * (lLoad.ilo + lLoad.ilp) + lLoad.dld + lLoad.dlc + lLoad.reinft + lLoad.sfi + lLoad.scs + lLoad.ssd
            calcY_Trap(Ma, Mb, x_start, x_end, w_D, w_D, xa, tDef, np, Leff, dsh, beb)
            updateDeflection(np, Qtype, Defisum, tDef, DefAsum, DefDsum)

            slab_h = Slab.h
            deck_h = Deck.h

            unequal_deck_index = 2

            If NUMALR = 0 Then
                'no partial area loads
            Else
                For i = 1 To NUMALR
                    load_total = lLoad.ALR(i, 1)
                    load_b = lLoad.ALR(i, 2)
                    load_a = lLoad.ALR(i, 3)
                    load_x = lLoad.ALR(i, 4)

                    ' Spread width in mm: the load width b, plus twice a, plus twice the concrete
                    ' depth above the deck.
                    load_width = load_b + 2 * load_a + 2 * (slab_h - deck_h)
                    ' The load is centred at load_x (mm) and clipped to the span. Dividing the
                    ' total by the clipped length in m gives the line load, so a clipped patch
                    ' keeps its full total on a shorter length. Example: load_x 500, width 1400
                    ' and Leff 4 give 0 to 1.2 m.
                    x_start = modUTIL.MAX(0, load_x - load_width / 2) / 1000
                    x_end = modUTIL.MIN(Leff * 1000, load_x + load_width / 2) / 1000
                    load_length = x_end - x_start
                    load_w = load_total / load_length

                    ' Strength factor by load type: 'L' uses the live factor, and any other type
                    ' the superimposed-dead or permanent one.
                    If (curProject.icode = design_code.BS5950) Then
                        If lLoad.ALRt(i) = "L" Then
                            fac = UKpsf.live
                        Else
                            fac = UKpsf.sdead
                        End If
                    Else
                        If lLoad.ALRt(i) = "L" Then
                            fac = Europsf.gamq
                        Else
                            fac = Europsf.gamg
                        End If
                    End If

                    ber = 1000
                    beb = 1000
                    ' A zero line load is skipped entirely.
                    If load_w = 0 Then
                    Else
                        ' Superposition: the load from x_start to the right support, followed by
                        ' the same load negated from x_end, leaves load only on x_start to x_end.
                        ' Example: Leff 4, x_start 1 and x_end 2 give +w on 1–4 and −w on 2–4.
                        calcMV_Trap(Ma, Mb, Ra_t, Rb_t, x_start, Leff, load_w * fac, load_w * fac, xa, tM_temp, tV_temp, np, beb, ber, Leff)
                        UpdateForces(unequal_deck_index, kfac, W_total, w_udl, fac, np, Vsum, Msum, Maz, tM_temp, tV_temp, R_left, R_right, Ra_t, Rb_t)

                        'deduction from the right end
                        If x_end < Leff Then
                            calcMV_Trap(Ma, Mb, Ra_t, Rb_t, x_end, Leff, -load_w * fac, -load_w * fac, xa, tM_temp, tV_temp, np, beb, ber, Leff)
                            UpdateForces(unequal_deck_index, kfac, W_total, w_udl, fac, np, Vsum, Msum, Maz, tM_temp, tV_temp, R_left, R_right, Ra_t, Rb_t)
                        End If

                        Qtype = lLoad.ALRt(i)
                        ' Deflections use the unfactored load_w, tagged with the load's own type.
                        calcY_Trap(Ma, Mb, x_start, Leff, load_w, load_w, xa, tDef, np, Leff, Ix_mean, beb)
                        updateDeflection(np, Qtype, Defisum, tDef, DefAsum, DefDsum)

                        If x_end < Leff Then
                            calcY_Trap(Ma, Mb, x_end, Leff, -load_w, -load_w, xa, tDef, np, Leff, Ix_mean, beb)
                            updateDeflection(np, Qtype, Defisum, tDef, DefAsum, DefDsum)
                        End If

                        ' Long-term deflection takes only the fac_psi share of an imposed 'L' load
                        ' and all of any other type.
                        Qtype = "D"
                        If lLoad.ALRt(i) = "L" Then
                            def_fac = fac_psi
                        Else
                            def_fac = 1
                        End If

                        calcY_Trap(Ma, Mb, x_start, Leff, load_w * def_fac, load_w * def_fac, xa, tDef, np, Leff, dsh, beb)
                        updateDeflection(np, Qtype, Defisum, tDef, DefAsum, DefDsum)

                        If x_end < Leff Then
                            calcY_Trap(Ma, Mb, x_end, Leff, -load_w * def_fac, -load_w * def_fac, xa, tDef, np, Leff, dsh, beb)
                            updateDeflection(np, Qtype, Defisum, tDef, DefAsum, DefDsum)
                        End If
                    End If
                Next

                ' Moves from 2 to 3 only when area loads exist; UpdateForces treats any value
                ' other than 1 the same way.
                unequal_deck_index = 3
            End If

            If NUMALL = 0 Then
            Else
                For i = 1 To NUMALL
                    load_w = lLoad.all(i, 1)
                    load_b = lLoad.all(i, 2)
                    load_a = lLoad.all(i, 3)
                    ' Line loads carry their own start and end positions in mm, rather than a
                    ' centre and width.
                    x_start = lLoad.all(i, 4) / 1000
                    x_end = lLoad.all(i, 5) / 1000

                    ' The spread width feeds AverageB, which returns beb and ber averaged over the
                    ' loaded length. Line-load diagrams are then divided by those widths instead
                    ' of the fixed 1000.
                    load_width = load_b + 2 * load_a + 2 * (slab_h - deck_h)

                    'effective widths averaged over the loaded length
                    AverageB(x_start, x_end, load_width, Leff, SPAN, SpanType, beb, ber)

                    If curProject.icode = design_code.BS5950 Then
                        If lLoad.ALLt(i) = "L" Then
                            fac = UKpsf.live
                        Else
                            fac = UKpsf.sdead
                        End If
                    Else
                        If lLoad.ALLt(i) = "L" Then
                            fac = Europsf.gamq
                        Else
                            fac = Europsf.gamg
                        End If
                    End If

                    If load_w = 0 Then
                    Else
                        ' Same superposition as for area loads: the factored load to the right
                        ' support, minus the same load from x_end.
                        calcMV_Trap(Ma, Mb, Ra_t, Rb_t, x_start, Leff, load_w * fac, load_w * fac, xa, tM_temp, tV_temp, np, beb, ber, Leff)
                        UpdateForces(unequal_deck_index, kfac, W_total, w_udl, fac, np, Vsum, Msum, Maz, tM_temp, tV_temp, R_left, R_right, Ra_t, Rb_t)

                        If x_end < Leff Then
                            calcMV_Trap(Ma, Mb, Ra_t, Rb_t, x_end, Leff, -load_w * fac, -load_w * fac, xa, tM_temp, tV_temp, np, beb, ber, Leff)
                            UpdateForces(unequal_deck_index, kfac, W_total, w_udl, fac, np, Vsum, Msum, Maz, tM_temp, tV_temp, R_left, R_right, Ra_t, Rb_t)
                        End If

                        Qtype = lLoad.ALLt(i)
                        calcY_Trap(Ma, Mb, x_start, Leff, load_w, load_w, xa, tDef, np, Leff, Ix_mean, beb)
                        updateDeflection(np, Qtype, Defisum, tDef, DefAsum, DefDsum)

                        If x_end < Leff Then
                            calcY_Trap(Ma, Mb, x_end, Leff, -load_w, -load_w, xa, tDef, np, Leff, Ix_mean, beb)
                            updateDeflection(np, Qtype, Defisum, tDef, DefAsum, DefDsum)
                        End If

                        Qtype = "D"
                        If lLoad.ALLt(i) = "L" Then
                            def_fac = fac_psi
                        Else
                            def_fac = 1
                        End If

                        calcY_Trap(Ma, Mb, x_start, Leff, load_w * def_fac, load_w * def_fac, xa, tDef, np, Leff, dsh, beb)
                        updateDeflection(np, Qtype, Defisum, tDef, DefAsum, DefDsum)

                        If x_end < Leff Then
                            calcY_Trap(Ma, Mb, x_end, Leff, -load_w * def_fac, -load_w * def_fac, xa, tDef, np, Leff, dsh, beb)
                            updateDeflection(np, Qtype, Defisum, tDef, DefAsum, DefDsum)
                        End If
                    End If
                Next
            End If
        End If

        'deflection due to the removal of props
        If Deck.Prop = 0 Then
            ' Prop-removal deflection uses CS.Vpr, which the construction-stage routines must have
            ' set, and the long-term inertia Ix_Long.
            NS.defpr = 0
        ElseIf Deck.Prop = 1 Then
            NS.defpr = 0.020833333333333332 * CS.Vpr * (Leff * 1000) ^ 3 / Deck.Em / Ix_Long
        ElseIf Deck.Prop = 2 Then
            NS.defpr = 0.035493827160493825 * CS.Vpr * (Leff * 1000) ^ 3 / Deck.Em / Ix_Long
        End If

        ' Default position of the fire moment maximum; it is replaced below when partial loads
        ' exist.
        Fire.MposMax = SPAN / 2

        If NUMALL > 0 Or NUMALR > 0 Then

            ' R_left and R_right are the left and right reactions summed over all superposed
            ' loads; like any VB local they start at zero.
            NS.Va = Math.Max(Math.Abs(R_left), Math.Abs(R_right))

            ' NS.Lv is the shear area over the end shear, but not less than a quarter of the
            ' effective span. Example: Av 2.0, Va 4.0 and Leff 4 give Max(0.5, 1.0) = 1.0.
            NS.Lv = Math.Max(Math.Abs(NS.Av / NS.Va), Slab.Leff / 4)

            ' With partial loads, the maxima and their positions come from the summed arrays. The
            ' UDL-only branch had already set NS.Map, NS.def and the other values directly.
            modUTIL.FindMax(Msum, xa, max_value, max_pos)
            NS.Map = max_value
            NS.MposMax = max_pos
            modUTIL.FindMax(Maz, xa, max_value, max_pos)
            Fire.Ma = max_value
            Fire.MposMax = max_pos
            modUTIL.FindMax(Defisum, xa, def_max, max_pos)
            NS.def = def_max
            NS.DiposMax = max_pos
            modUTIL.FindMax(DefAsum, xa, def_max, max_pos)
            NS.defA = def_max
            NS.DAposMax = max_pos
            modUTIL.FindMax(DefDsum, xa, def_max, max_pos)
            NS.defD = def_max
            NS.DDposMax = max_pos
        End If

        If conType = 2 And typeofdeck = typeofdeck_index.Deep_Deck Then

            ' For conType 2 on a deep deck, short-term deflections and the prop deflection are
            ' multiplied by 0.8, and the long-term one by 0.7.
            NS.def = 0.8 * NS.def
            NS.defA = 0.8 * NS.defA
            NS.defD = 0.7 * NS.defD
            NS.defpr = 0.8 * NS.defpr

        End If

    End Sub

    ''' <summary>
    ''' Adds one load's tM and tV into the running sums and its reactions into rleft and rright, and
    ''' adds the moment times kfac into MsumF. kfac is Wuf / udlT on the first, UDL call and 1/fac
    ''' afterwards, so MsumF takes the UDL at the fire-case level and the partial loads back at
    ''' their unfactored size. Example: Wuf 6 and udlT 9 give kfac 0.667.
    ''' </summary>
    Public Sub UpdateForces(ByVal kcount As Integer, ByVal kfac As Single, ByVal Wuf As Single, ByVal udlT As Single, ByVal fac As Single, ByVal np As Single, ByRef Vsum() As Single, ByRef Msum() As Single, ByRef MsumF() As Single,
                            ByVal tM() As Single, ByVal tV() As Single, ByRef rleft As Single, ByRef rright As Single, ByRef Ra As Single, ByRef Rb As Single)
        Dim i As Single

        If (kcount = 1) Then
            ' kfac is passed ByVal and always recomputed here, so the value the caller passes has
            ' no effect.
            kfac = Wuf / udlT
        Else
            kfac = 1 / fac
        End If
        For i = 1 To np
            Msum(i) = Msum(i) + tM(i)
            Vsum(i) = Vsum(i) + tV(i)
            MsumF(i) = MsumF(i) + tM(i) * kfac
            ' NS.Mi and NS.Vi are refreshed on every call to mirror the running sums.
            NS.Mi(i) = Msum(i)
            NS.Vi(i) = Vsum(i)
        Next i
        rleft = rleft + Ra
        rright = rright + Rb
    End Sub

    ''' <summary>
    ''' Adds tDef into the sum chosen by def_Type: 'L' for imposed, 'S' for superimposed, 'D' for
    ''' long-term. Any other type adds nothing, but the NS copies of all three sums are still
    ''' refreshed. Arrays run from 1 to np.
    ''' </summary>
    Public Sub updateDeflection(ByRef np As Single, ByRef def_Type As String, ByRef Defisum() As Single, ByRef tDef() As Single, ByRef DefAsum() As Single, ByRef DefDSum() As Single)
        Dim i As Single
        For i = 1 To np
            'i denotes the deflection calculated at length i*L/(n-1)

            If def_Type = "L" Then
                Defisum(i) = Defisum(i) + tDef(i)
            End If
            If def_Type = "S" Then
                DefAsum(i) = DefAsum(i) + tDef(i)
            End If
            If def_Type = "D" Then
                DefDSum(i) = DefDSum(i) + tDef(i)
            End If
            NS.defii(i) = Defisum(i)
            NS.defAi(i) = DefAsum(i)
            NS.defDi(i) = DefDSum(i)

        Next i

    End Sub

#End Region

#End Region

#End Region

#Region "LOAD CALCULATIONS FOR STEEL & COMPOSITE"

#Region "GETFACTOREDLOAD_UDL"

    ''' <summary>
    ''' Factored intensities of partial line (ALL) and area (ALR) loads for one Eurocode
    ''' combination, written into loc_ALL and loc_ALR; the array lengths set the loop counts, and
    ''' index 0 is skipped. Permanent types 'S' and 'D' get gamma_G·xi, and imposed 'L' gets gamma_Q
    ''' times the combination factor. A type other than S, D or L keeps the factor left from the
    ''' previous item, which is zero for the first item.
    ''' </summary>
    Public Sub getFactoredLoadEC_Additional(ByVal load_case As en_load_combination, ByRef loc_ALL() As Single, ByRef loc_ALR() As Single)

        Dim factor_psi_g_imp As Single
        Dim xi As Single
        Dim gamma_G As Double
        Dim gamma_Q As Double
        Dim factor_gamma_g_perm As Single
        Dim factor_gamma_q_imp As Single

        factor_gamma_g_perm = 1.0!
        gamma_G = Europsf.gamg
        gamma_Q = Europsf.gamq

        For i As Integer = 1 To loc_ALL.Length - 1
            Select Case load_case

                Case en_load_combination.EC_lc1

                    ' EC_lc1 reduces imposed loads by psi0 and keeps the full permanent factor;
                    ' EC_lc2 applies xi to permanent loads and keeps the full imposed factor.
                    factor_gamma_q_imp = Europsf.psi0
                    xi = 1.0!
                Case en_load_combination.EC_lc2

                    factor_gamma_q_imp = 1.0!
                    xi = Europsf.xi

                Case en_load_combination.EC_lc3_CaseB_Equipment1, en_load_combination.EC_lc3_CaseC_Equipment2, en_load_combination.EC_lc3_Equipment3

                    factor_gamma_q_imp = 1.0!
                    xi = 1.0!
                Case en_load_combination.EC_lc4

                    ' EC_lc4 sets both partial factors to 1 and applies psi1 to imposed loads
                    ' through factor_gamma_g_perm. These assignments persist through the ALR loop
                    ' below.
                    factor_gamma_g_perm = Europsf.psi1
                    xi = 1.0!
                    factor_gamma_q_imp = 1.0!
                    gamma_G = 1.0!
                    gamma_Q = 1.0!
            End Select

            Select Case lLoad.ALLt(i)
                Case "S"
                    factor_psi_g_imp = gamma_G * xi
                Case "D"
                    factor_psi_g_imp = gamma_G * xi
                Case "L"
                    factor_psi_g_imp = gamma_Q * factor_gamma_q_imp * factor_gamma_g_perm
            End Select
            loc_ALL(i) = lLoad.all(i, 1) * factor_psi_g_imp
        Next

        For i As Integer = 1 To loc_ALR.Length - 1
            Select Case load_case

                Case en_load_combination.EC_lc1

                    factor_gamma_q_imp = Europsf.psi0
                    xi = 1.0!

                Case en_load_combination.EC_lc2

                    factor_gamma_q_imp = 1.0!
                    xi = Europsf.xi
                Case en_load_combination.EC_lc3_CaseB_Equipment1, en_load_combination.EC_lc3_CaseC_Equipment2, en_load_combination.EC_lc3_Equipment3

                    factor_gamma_q_imp = 1.0!
                    xi = 1.0!
                Case en_load_combination.EC_lc4
                    factor_gamma_g_perm = Europsf.psi1
                    xi = 1.0!
                    factor_gamma_q_imp = 1.0!
                    gamma_G = 1.0!
                    gamma_Q = 1.0!
            End Select

            Select Case lLoad.ALRt(i)
                Case "S"
                    factor_psi_g_imp = gamma_G * xi
                Case "D"
                    factor_psi_g_imp = gamma_G * xi
                Case "L"
                    factor_psi_g_imp = gamma_Q * factor_gamma_q_imp * factor_gamma_g_perm
            End Select
            ' Area loads become a line intensity by dividing the total by the width ALR(i,2) in m.
            ' Example: a total of 10 over 500 mm gives 20.
            loc_ALR(i) = lLoad.ALR(i, 1) / (lLoad.ALR(i, 2) / 1000) * factor_psi_g_imp
        Next

    End Sub

    ''' <summary>
    ''' Factors the unfactored UDL components, either for BS5950 or for a chosen Eurocode
    ''' combination. lc1 applies psi0 to imposed loads, lc2 applies xi to permanent loads, the lc3
    ''' cases are unfactored, and lc4 applies psi1 to imposed loads and uses the ponding concrete
    ''' load scaled by Slab.rhoD / Slab.rhoW. A combination not listed leaves the ByRef outputs as
    ''' they came in.
    ''' </summary>
    Public Sub GetFactoredLoad_UDL(ByVal EC_combination_case As en_load_combination, ByRef dld As Single, ByRef dlc As Single, ByRef ilo As Single, ByRef scs As Single, ByRef sfi As Single, ByRef ilp As Single, ByRef ssd As Single, ByRef reinf As Single)
        'the load files keep the loads unfactored

        'ELU(STR/GEO) (Set B)
        If curProject.icode = design_code.BS5950 Then
            dld = lLoad.dld * UKpsf.dead
            dlc = lLoad.dlc * UKpsf.dead
            ilo = lLoad.ilo * UKpsf.live
            scs = lLoad.scs * UKpsf.sdead
            sfi = lLoad.sfi * UKpsf.sdead
            ilp = lLoad.ilp * UKpsf.live
            ssd = lLoad.ssd * UKpsf.sdead
            reinf = lLoad.reinft * UKpsf.dead
        Else
            Select Case EC_combination_case
                Case en_load_combination.EC_lc1
                    dld = lLoad.dld * Europsf.gamg
                    dlc = lLoad.dlc * Europsf.gamg
                    ilo = lLoad.ilo * Europsf.gamq * Europsf.psi0
                    scs = lLoad.scs * Europsf.gamg
                    sfi = lLoad.sfi * Europsf.gamg
                    ilp = lLoad.ilp * Europsf.gamq * Europsf.psi0
                    ssd = lLoad.ssd * Europsf.gamg
                    reinf = lLoad.reinft * Europsf.gamg

                Case en_load_combination.EC_lc2
                    dld = lLoad.dld * Europsf.gamg * Europsf.xi
                    dlc = lLoad.dlc * Europsf.gamg * Europsf.xi
                    ilo = lLoad.ilo * Europsf.gamq
                    scs = lLoad.scs * Europsf.gamg * Europsf.xi
                    sfi = lLoad.sfi * Europsf.gamg * Europsf.xi
                    ilp = lLoad.ilp * Europsf.gamq
                    ssd = lLoad.ssd * Europsf.gamg * Europsf.xi
                    reinf = lLoad.reinft * Europsf.gamg * Europsf.xi

                Case en_load_combination.EC_lc3_CaseB_Equipment1, en_load_combination.EC_lc3_CaseC_Equipment2, en_load_combination.EC_lc3_Equipment3
                    dld = lLoad.dld
                    dlc = lLoad.dlc
                    ilo = lLoad.ilo
                    scs = lLoad.scs
                    sfi = lLoad.sfi
                    ilp = lLoad.ilp
                    ssd = lLoad.ssd
                    reinf = lLoad.reinft

                Case en_load_combination.EC_lc4
                    dld = lLoad.dld
                    dlc = lLoad.dlc_SuperPonding * Slab.rhoD / Slab.rhoW
                    ilo = Europsf.psi1 * lLoad.ilo
                    scs = lLoad.scs
                    sfi = lLoad.sfi
                    ilp = Europsf.psi1 * lLoad.ilp
                    ssd = lLoad.ssd
                    reinf = lLoad.reinft
            End Select
        End If

    End Sub

    Public Sub GetFactoredLoad_UDL(ByRef dld As Single, ByRef dlc As Single, ByRef ilc As Single, ByRef Reinf As Single)
        'the load files keep the loads unfactored

        'ELU(STR/GEO) (Set B)
        If curProject.icode = design_code.BS5950 Then
            ' Construction-stage overload: factors dld, dlc, ilc and the reinforcement load with
            ' the BS5950 factors, or with the Eurocode ones in the Else branch.
            dld = lLoad.dld * UKpsf.dead
            dlc = lLoad.dlc * UKpsf.dead
            ilc = lLoad.ilc * UKpsf.live
            Reinf = lLoad.reinft * UKpsf.dead
        Else
            dld = lLoad.dld * Europsf.gamg 'Gamma_G
            dlc = lLoad.dlc * Europsf.gamg
            ilc = lLoad.ilc * Europsf.gamq 'gamma_Q
            Reinf = lLoad.reinft * Europsf.gamq
        End If

    End Sub

#End Region

#Region "CALCULATION OF MAXIMUM VALUES & UTILITY FUNCTIONS"

    'deflections of a simply supported span under a trapezoidal load from xam to the right support
    Public Sub calcY_Trap(ByRef Ma As Single, ByRef Mb As Single, ByRef xam As Single, ByRef xb As Single, ByRef wam As Single, ByRef wbm As Single, ByRef Position() As Single, ByRef def() As Single, ByRef np As Single, ByRef L As Single, ByRef Ix As Single, ByRef beb As Single)
        ' Everything is converted to mm: L and xam are multiplied by 1000 and the loads divided by
        ' 1000. def is sized to nPoints and indexed from 1.
        ReDim def(nPoints)
        Dim E_mod, pt, I_sec, dx As Single
        Dim L_mm As Single = L * 1000
        Dim theta0, R_a, R_b, y, w1, w2, x As Single
        Dim x_a As Single = xam * 1000
        w1 = wam / 1000
        w2 = wbm / 1000
        E_mod = Deck.Em
        I_sec = Ix
        ' Same reaction formula as calcMV_Trap, in these units.
        R_a = w1 / 2 / L_mm * (L_mm - x_a) ^ 2 + (w2 - w1) / 6 / L_mm * (L_mm - x_a) ^ 2
        R_b = (w1 + w2) / 2 * (L_mm - x_a) - R_a
        ' theta0 is the slope at the left support that brings the deflection back to zero at x =
        ' L. For a full-span uniform load (x_a 0), it reduces to −w·L³/(24·E·I).
        y = -w1 / (24 * E_mod * I_sec * L_mm) * (L_mm - x_a) ^ 2 * (L_mm ^ 2 + 2 * x_a * L_mm - x_a ^ 2)
        y = y - (w2 - w1) / (360 * E_mod * I_sec * L_mm) * (L_mm - x_a) ^ 2 * (7 * L_mm ^ 2 + 6 * x_a * L_mm - 3 * x_a ^ 2)
        theta0 = y
        dx = L / (nPoints - 1)
        For pt = 1 To nPoints
            x = dx * (pt - 1) * 1000
            ' Double integration with Macaulay brackets: the reaction term, plus the uniform and
            ' triangular load terms from x_a onward.
            y = theta0 * x
            y = y + R_a * x ^ 3 / 6 / E_mod / I_sec - w1 / 24 / E_mod / I_sec * delta(x, x_a, 4)
            y = y - (w2 - w1) / 120 / E_mod / I_sec / (L_mm - x_a) * delta(x, x_a, 5)
            ' The sign is flipped so that downward deflection is positive, then scaled by
            ' 1000/beb; a beb of 1000 leaves it unchanged.
            def(pt) = -y * 1000 / beb
        Next
    End Sub

    'Macaulay bracket <x - A>^n
    Public Function delta(ByRef x As Single, ByRef A As Single, ByRef n As Single) As Single
        ' Zero left of A, and (x − A)^n from A onward. Example: x 3, A 1 and n 2 give 4.
        If x < A Then
            Return 0
        Else
            Return (x - A) ^ n
        End If
    End Function

    'average effective widths for bending (beb) and shear (ber) over the loaded length xs to xe
    Public Sub AverageB(ByRef xs As Single, ByRef xe As Single, ByRef bm As Single, ByRef L As Single, ByRef SPAN As Single, ByRef SpanType As Single, ByRef beb As Single, ByRef ber As Single)
        Dim dist() As Single
        Dim pt As Single
        ' Eleven points give ten equal strips over xs to xe. Each strip uses the distance from its
        ' midpoint to the nearer support of SPAN.
        Dim npts As Single = 11
        ReDim dist(npts)
        Dim be_b, be_r, sum_beb, sum_ber, dx As Single
        Dim xpos(npts) As Single
        sum_beb = 0
        sum_ber = 0
        dx = (xe - xs) / (npts - 1)
        For pt = 0 To npts - 1
            xpos(pt) = xs + pt * dx
            If pt > 0 Then
                dist(pt) = modUTIL.MIN((xpos(pt) + xpos(pt - 1)) / 2, SPAN - (xpos(pt) + xpos(pt - 1)) / 2)
                ' SpanType 1 uses a factor of 2 on the bending-width spread, and other span types
                ' use 4/3; the shear width uses a factor of 1. Example: bm 500, L 4 and d 1 give
                ' be_b = 0.5 + 2 × 0.75 × 1 = 2.0.
                If SpanType = 1 Then
                    be_b = bm / 1000 + 2 * (1 - dist(pt) / L) * dist(pt)
                Else
                    be_b = bm / 1000 + 4 / 3 * (1 - dist(pt) / L) * dist(pt)
                End If
                be_r = bm / 1000 + (1 - dist(pt) / L) * dist(pt)
                sum_beb = sum_beb + be_b * dx
                sum_ber = sum_ber + be_r * dx
            End If
        Next
        ' Strip widths weighted by strip length and divided by the loaded length give the average
        ' width.
        beb = sum_beb / (xe - xs)
        ber = sum_ber / (xe - xs)
        ' Averages are capped at 1.8 m and returned in mm, so 2.0 becomes 1800.
        beb = modUTIL.MIN(beb, 1.8) * 1000
        ber = modUTIL.MIN(ber, 1.8) * 1000
    End Sub

    ''' <summary>
    ''' Two-span continuous beam with unequal spans under UDLs: w1 on the long span, and on the
    ''' short span w2h for the hogging case or w2s for the sagging case. It returns the support
    ''' moment, the end and central reactions, the sagging maximum and its position, the companion
    ''' sagging moment, the shear at the internal support, the largest dead-load deflection of the
    ''' long span, and an end reaction of the short span.
    ''' </summary>
    Public Sub calcUnequalSpans(ByRef w1 As Single, ByRef w2h As Single, ByRef w2s As Single, ByRef Msag As Single, ByRef Mhog As Single, ByRef MaPn As Single, ByRef defC_max As Single, ByRef Ras As Single, ByRef Rah As Single, ByRef Rbh As Single, ByRef VaM As Single, ByRef xc_max As Single, ByRef RcUP As Single)
        Dim def_x, dx, pt, span_long, span_short, L_long, L_short As Single
        Dim Leff_deck As Single = Deck.Leff
        ' The short span is shortened by the same amount as the difference between the long span's
        ' effective and nominal lengths. Example: SPAN1 4, SPAN2 3 and Deck.Leff 3.9 give L_equiv
        ' 2.9, so L_long is 3.9 and L_short is 2.9.
        Dim L_equiv As Single = modUTIL.MIN(SPAN1, SPAN2) + (Leff_deck - modUTIL.MAX(SPAN1, SPAN2))
        L_long = modUTIL.MAX(Leff_deck, L_equiv)
        L_short = modUTIL.MIN(Leff_deck, L_equiv)
        ' Support moment of a two-span beam: (w1·L1³ + w2·L2³) / (8·(L1 + L2)). With equal loads w
        ' and equal spans L, this reduces to w·L²/8.
        Mhog = (w1 * L_long ^ 3 + w2h * L_short ^ 3) / 8 / (L_long + L_short)
        Rbh = (w1 * L_long ^ 2 * (L_long + 4 * L_short) + w2h * L_short ^ 2 * (L_short + 4 * L_long)) / 8 / L_long / L_short
        Ras = (w1 * L_long ^ 2 * (3 * L_long + 4 * L_short) - w2s * L_short ^ 3) / 8 / L_long / (L_long + L_short)
        Dim npts, R_dead, w_dead, x_pos, x_def As Single
        ' x_max equals Ras / w1, the point of zero shear in the long span, where Msag is taken.
        Dim x_max As Single = (w1 * L_long ^ 2 * (3 * L_long + 4 * L_short) - w2s * L_short ^ 3) / 8 / w1 / L_long / (L_long + L_short)
        xc_max = x_max
        Msag = Ras * x_max - w1 * x_max ^ 2 / 2

        'deflection of the long span under dead load
        w_dead = lLoad.dlc + lLoad.dld
        ' The same end reaction, with w_dead unfactored on both spans, used for the long-span
        ' deflection.
        R_dead = (w_dead * L_long ^ 2 * (3 * L_long + 4 * L_short) - w_dead * L_short ^ 3) / 8 / L_long / (L_long + L_short)
        x_pos = 0
        defC_max = 0
        x_def = 0
        npts = 51
        dx = L_long / (npts - 1)
        For pt = 1 To npts
            x_pos = x_pos + dx
            ' Deflection from the end reaction and load, with the constant chosen to give zero at
            ' x = L_long, scaled by 10^9. The loop keeps the largest positive value and records
            ' its position.
            def_x = 1 / Deck.Em / Deck.Ix * (-R_dead * x_pos ^ 3 / 6 + w_dead * x_pos ^ 4 / 24 + (R_dead * L_long ^ 2 / 6 - w_dead * L_long ^ 3 / 24) * x_pos) * 1000000000.0
            If def_x > defC_max Then
                x_def = x_pos
                defC_max = def_x
            End If
        Next

        ' Hogging case: the end reaction with w2h on the short span. MaPn is the sagging moment at
        ' zero shear for that case, and VaM = Rah − w1·L_long is the shear just left of the
        ' internal support; the caller takes its magnitude.
        x_max = (w1 * L_long ^ 2 * (3 * L_long + 4 * L_short) - w2h * L_short ^ 3) / 8 / w1 / L_long / (L_long + L_short)
        Rah = (w1 * L_long ^ 2 * (3 * L_long + 4 * L_short) - w2h * L_short ^ 3) / 8 / L_long / (L_long + L_short)
        MaPn = Rah * x_max - w1 * x_max ^ 2 / 2
        VaM = Rah - w1 * L_long

        'uplift reaction at the end of the short span
        span_long = L_long
        span_short = modUTIL.MIN(SPAN1, SPAN2)
        ' End reaction of the short span, with lLoad.dld on it and w1 on the long span; a negative
        ' result is an upward reaction. Check: equal spans L with equal loads w give 3wL/8.
        RcUP = lLoad.dld * span_short ^ 2 * (3 * span_short + 4 * span_long) - w1 * span_long ^ 3
        RcUP = RcUP / 8 / span_short / (span_long + span_short)
    End Sub

    ''' <summary>
    ''' Double equal span analysed by IEM, working through the shared solver double_equal and
    ''' writing into CS, Deck and lLoad. Case 1 keeps the coefficient deflections. Case 2 runs ULS
    ''' loads and case 3 SLS loads; each solves once, lets calcLoads compute the ponding load from
    ''' the resulting CS.def, then solves again with the updated concrete load. Final values take
    ''' the larger of the simple and IEM results.
    ''' </summary>
    Public Sub calcDoubleEqual(ByVal L As Double, ByVal dld As Single, ByVal dlc As Single, ByVal ilc As Single)
        Dim def1_simple, d1_iem, def2_simple, d2_iem As Single
        Dim Ixh As Single
        Dim run_no As Integer
        Dim dummy_load As Single
        Dim def_coef, dlcp, reinf, Man_coef, MaPn_coef, sigma_ratio, Man_simple, Man_iem, M_max, MaPn_simple, Map_iem As Single
        Dim nspans As Integer
        Dim RL_simple, Ra_iem, V_max, Va_coef, Va_simple, Va_iem, VaM_simple, VaM_iem, y_max As Single

        With double_equal
            run_no = .noruns
            If run_no = 1 Then .Init()
            .inp_SPAN = L
            ' EI is Ixh·10^-12 × Em·10^9, which equals Ixh·Em/1000, the same scaling
            ' calcDoubleEqual_iterative uses.
            .inp_EIh = Deck.Ixh / 1000000000000.0 * Deck.Em * 1000000000.0
            .inp_EIs = Deck.Ix / 1000000000000.0 * Deck.Em * 1000000000.0

            'simplified coefficients for the double equal span
            MaPn_coef = 0.07 * dld + 0.07 * dlc + 0.262 * ilc / 3
            ' The same two-span coefficients as calcCSForces, scaled by L² and L below to give
            ' first estimates.
            Man_coef = 0.125 * dld + 0.125 * dlc + 0.25 * ilc / 3
            Va_coef = 1.25 * dld + 1.25 * dlc + 2.5 * ilc / 3
            def_coef = 0.0054 * (lLoad.dlc + lLoad.dld)

            nspans = (Deck.Prop + 1) * SpanType
            ' Same prop rule as getPropForces, without the reinforcement load. With two props,
            ' CS.defP takes the deflection coefficient.
            If Deck.Prop = 1 Then
                CS.defP = 0
                If nspans >= 3 Then
                    CS.Vpr = 1.1 * (lLoad.dlc + lLoad.dld) * L
                Else
                    CS.Vpr = 1.25 * (lLoad.dlc + lLoad.dld) * L
                End If
            ElseIf Deck.Prop = 2 Then
                CS.defP = def_coef
                CS.Vpr = 1.1 * (lLoad.dlc + lLoad.dld) * L
            Else
                CS.defP = 0
                CS.Vpr = 0
            End If

            CS.MaPn = MaPn_coef * L ^ 2 * 1
            CS.Man = Man_coef * L ^ 2 * 1
            CS.Va = Va_coef * L * 1
            CS.def = def_coef * L * (L * 1000) ^ 3 / Deck.Em / Deck.Ix

            ' First run only: noruns is set to 2 before calcCSForces is called, so a nested call
            ' back into this method skips this block. When control returns, noruns is still 2 and
            ' the outer call exits.
            If run_no = 1 Then
                .noruns = 2
                CS.def1 = CS.def
                calcLoads(conStage, dummy_load)
                dld = lLoad.dld
                dlc = lLoad.dlc
                ilc = lLoad.ilc
                lLoad.dlcP_case1 = lLoad.dlcp
                calcCSForces()
                If .noruns = 2 Then
                    Exit Sub
                End If
            End If

            Deck.Ixh_h_case1 = Ixh

            ' Coefficient results kept for comparison with the IEM results; the simple solution
            ' provides no reaction or VaM, so both are 0.
            Man_simple = CS.Man
            MaPn_simple = CS.MaPn
            Va_simple = CS.Va
            RL_simple = 0
            VaM_simple = 0
            V_max = CS.Va * 1000
            M_max = Math.Max(Man_simple, MaPn_simple)
            def1_simple = CS.def / 1000
            def2_simple = CS.def / 1000

            'case 1 deflections
            CS.def_Case1exclPond = CS.def1
            ' Case 1 deflections: CS.def1 was stored on the first run, and CS.def now holds the
            ' value from the nested pass.
            CS.def_Case1inclPond = CS.def
            CS.def = 0
            CS.def1 = 0
            calcLoads(conStage, dummy_load)

            'case 2: ULS loads
            reinf = 0
            ' Case 2, ULS: span 1 carries all three factored loads and span 2 only dld, in N.
            GetFactoredLoad_UDL(dld, dlc, ilc, reinf)
            .inp_EIh = Deck.Ixh / 1000000000000.0 * Deck.Em * 1000000000.0
            .inp_EIs = Deck.Ix / 1000000000000.0 * Deck.Em * 1000000000.0
            .inp_w1 = (dld + dlc + ilc) * 1000
            .inp_w2 = dld * 1000
            ' First solve without ponding. Its deflection goes into CS.def so that calcLoads can
            ' work out lLoad.dlcp, which is then added to span 1 for the second solve.
            calcDoubleEqual_iterative(Ixh)
            CS.def1 = Math.Max(Math.Abs(.res_d1), Math.Abs(.res_d2)) * 1000
            CS.def = CS.def1
            calcLoads(conStage, dummy_load)
            lLoad.dlcP_case2 = lLoad.dlcp
            dlcp = lLoad.dlcp
            .inp_w1 = (dld + dlc + ilc + dlcp) * 1000
            .inp_w2 = dld * 1000
            calcDoubleEqual_iterative(Ixh)
            CS.def = Math.Max(Math.Abs(.res_d1), Math.Abs(.res_d2)) * 1000
            CS.def_Case2exclPond = CS.def1
            CS.def_Case2inclPond = CS.def
            Deck.Ixh_s_case2 = Ixh

            ' Solver results divided by 1000. Va_iem sums the shears on both sides of the support,
            ' while VaM_iem takes the span 1 side only.
            Man_iem = .res_Mhmax / 1000
            Map_iem = .res_Msmax / 1000
            Va_iem = (.res_S1 + .res_S2) / 1000
            Ra_iem = .res_R_a / 1000
            VaM_iem = .res_S1 / 1000
            d1_iem = Math.Abs(.res_d1)
            d2_iem = Math.Abs(.res_d2)

            ' Each quantity is the larger of the simple and IEM values, and the companions follow
            ' whichever gave the larger moment. Example: Man_simple 5 and Man_iem 6 take MaPn, VaM
            ' and RLM from the IEM run.
            CS.Man = Math.Max(Man_simple, Man_iem)
            CS.Map = Math.Max(MaPn_simple, Map_iem)
            If Man_simple >= Man_iem Then
                CS.MaPn = MaPn_simple
                CS.VaM = VaM_simple
                CS.RLM = RL_simple
            Else
                CS.MaPn = Map_iem
                CS.VaM = VaM_iem
                CS.RLM = Ra_iem
            End If
            If MaPn_simple >= Map_iem Then
                CS.RLP = RL_simple
            Else
                CS.RLP = Ra_iem
            End If
            CS.Va = Math.Max(Va_simple, Va_iem)

            ' V_max compares half the simple reaction, in N, with the larger IEM shear.
            V_max = Math.Max(V_max / 2, Math.Max(.res_S1, .res_S2))
            M_max = Math.Max(M_max, Math.Max(Man_iem, Map_iem))
            .pri_MAX_MOMENT = M_max
            .pri_MAX_SHEAR = V_max / 1000
            .pri_MAX_REACTION = Math.Max(Va_simple, Va_iem)

            'case 3: SLS loads
            CS.def = 0
            CS.def1 = 0
            ' Case 3, SLS: both spans are loaded alike, first with the concrete load without
            ' ponding, then with lLoad.dlc after calcLoads has updated it.
            dld = lLoad.dld
            dlc = lLoad.dlc_no_ponding_unfact
            .inp_w1 = (dld + dlc) * 1000
            .inp_w2 = (dld + dlc) * 1000
            calcDoubleEqual_iterative(Ixh)
            CS.def1 = Math.Max(Math.Abs(.res_d1), Math.Abs(.res_d2)) * 1000
            CS.def = CS.def1
            calcLoads(conStage, dummy_load)
            lLoad.dlcP_case3 = lLoad.dlcp
            dld = lLoad.dld
            dlc = lLoad.dlc
            .inp_w1 = (dld + dlc) * 1000
            .inp_w2 = (dld + dlc) * 1000
            calcDoubleEqual_iterative(Ixh)
            Deck.Ixh_sls_case3 = Ixh
            CS.def = Math.Max(Math.Abs(.res_d1), Math.Abs(.res_d2)) * 1000
            CS.def_Case3exclPond = CS.def1
            CS.def_Case3inclPond = CS.def

            'SLS stresses in the deck
            y_max = modUTIL.MAX(Deck.yp, Deck.h - Deck.yp)
            CS.sigma_sag_sls = .res_Msmax * 1000 / (Deck.Ix / y_max)
            CS.sigma_hog_sls = .res_Mhmax * 1000 / (Deck.Ixh_sls_case3 / y_max)
            ufs.sls_sigma_hog = CS.sigma_hog_sls / Deck.py
            ufs.sls_sigma_sag = CS.sigma_sag_sls / Deck.py
            sigma_ratio = Math.Max(ufs.sls_sigma_hog, ufs.sls_sigma_sag)
            If ufs.cs < sigma_ratio Then ufs.cs = sigma_ratio
        End With
    End Sub

    'iterate the hogging stiffness until the support shears converge
    Public Sub calcDoubleEqual_iterative(ByRef Ixh As Single)
        ' Updates the hogging stiffness from the support shear until two successive shear
        ' estimates differ by 5 or less. S_new starts at 100 and S_prev at 0, so the loop always
        ' runs at least once.
        Dim vchk_a, vchk_b As Single
        Dim S_prev As Single = 0
        Dim fail_flag, Ixh_new As Single
        Dim S_new As Single = 100
        Dim fail_reason As String = String.Empty
        Dim EIh, vchk_c, vchk_d, vchk_e, vchk_f, vchk_g, EIhog_k, EIhog_m As Single
        Dim S1, S2 As Single

        chkV(fail_flag, vchk_a, vchk_b, vchk_c, vchk_d, vchk_e, vchk_f, vchk_g, fail_reason)

        With double_equal
            Do While Math.Abs(S_prev - S_new) > 5
                double_equal.solver()
                S1 = double_equal.res_S1
                S2 = double_equal.res_S2
                S_prev = modUTIL.MAX(S1, S2)
                EIhog_k = Deck.EIhog_k
                EIhog_m = Deck.EIhog_m
                ' New hogging inertia: Deck.Ixh × (EIhog_k + EIhog_m × ratio), where the ratio is
                ' the larger support shear over CS.Vr·1000, floored at 0.1·Deck.Ixh. It always
                ' starts from Deck.Ixh, not from the previous iteration. Example: k 1, m −0.5 and
                ' ratio 0.6 give 0.7·Deck.Ixh.
                Ixh_new = Math.Max(0.1 * Deck.Ixh, Deck.Ixh * (EIhog_k + EIhog_m * (S_prev / (CS.Vr * 1000))))
                ' Ixh·Em/1000 matches the EI scaling used when calcDoubleEqual first sets inp_EIh.
                EIh = Ixh_new * Deck.Em / 1000
                .inp_EIh = EIh
                Ixh = Ixh_new
                ' A second solve with the updated stiffness gives S_new, which the loop compares
                ' with the shear from the first solve of the same pass.
                double_equal.solver()
                S1 = double_equal.res_S1
                S2 = double_equal.res_S2
                S_new = modUTIL.MAX(S1, S2)
            Loop
        End With
    End Sub
#End Region

#End Region

End Module
