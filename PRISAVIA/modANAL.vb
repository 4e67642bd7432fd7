Option Strict Off
Option Explicit On

Imports MB.Tools
Imports lorvara_EC_CommonLib.lorvaraEurocodeLibrary.EC_slab_member_check

''' <summary>
''' The analysis driver and the construction stage: loads and ponding, deck web shear and
''' crushing, forces to BS 5950-6 or EN 1993-1-3/EN 1994-1-1, moment redistribution, unity
''' factors and deflection limits. The normal stage (modANAL_NS) and fire (modANAL_Fire) are
''' further parts of this module.
''' </summary>
Partial Module modANAL

    ''' <summary>
    ''' Runs the stage "ALL", "CONS" (construction) or "NORM" (normal stage, serviceability, fire and
    ''' minimum reinforcement) on the globals. FAIL is True on a calculation error, which is also
    ''' left in lError_Code, lError_Message and lError_Source; a unity factor above 1 is a result.
    ''' </summary>
    Public Sub Analyse(ByRef FAIL As Boolean, ByVal stage As String)
        On Error GoTo errorhandler
        Dim load As Single
        Dim ErrMsg As String = ""
        FAIL = False

        PrepareAnalysis(stage)

        If stage = "ALL" Or stage = "CONS" Then
            ConstructionStage(FAIL)
            If FAIL Then Exit Sub
        End If

        If stage = "ALL" Or stage = "NORM" Then
            calcLoads(norStage, load)
            chkNormalStage(FAIL)
            If FAIL Then Exit Sub
            chkServiceability()

            Dim o1, o2 As Single
            If curProject.icode = design_code.BS5950 Then
                Dim res As New EC_slab_PIM.pim_results_type
                chkFire(FAIL, FIL1, FIL2, o1, o2, res)
            Else
                chkEuroFire(FAIL, FIL1, FIL2, o1, o2, rslt_pim.slab_res6_fire)
            End If
            If FAIL Then Exit Sub

            If UserselectedCalulateMinMesh Or UserselectedCalulateMinBar Then
                Dim meshFail As Boolean
                MinimumMesh(meshFail, ErrMsg)
            End If
        End If
        Exit Sub

errorhandler:
        FAIL = True
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Sub: Analyse Module: modANAL"
    End Sub

    ''' <summary>
    ''' Step 1: span, partial factors, the values the controller attaches as meta properties,
    ''' arrays, reinforcement and the input log.
    ''' </summary>
    Private Sub PrepareAnalysis(ByVal stage As String)
        Dim AddBarReinf As Single
        Dim reinft As Double
        Dim meta As Object

        Select Case SpanType
            Case spanType_index.Single
                SPAN2 = 0
            Case spanType_index.Multiple
                SPAN2 = SPAN1
        End Select
        'the critical span is the longer span
        SPAN = Math.Max(SPAN1, SPAN2)

        Europsf.psi = Europsf.psi1
        Europsf.psiS = Europsf.psi2

        meta = MetaPropertyExtender.GetMetaProperty(PrisaviaProject, "TORVONIXConstructionLoad")
        If meta IsNot Nothing Then lLoad.ilc = CSng(meta)
        meta = MetaPropertyExtender.GetMetaProperty(PrisaviaProject, "web_crushing_combined_uf")
        If meta IsNot Nothing Then webcrushUF = CSng(meta) Else webcrushUF = 1

        ReDim LA(DataPts), Mod_DForce(DataPts), Mod_DMom(DataPts), Mod_Mom(DataPts)

        getMeshdia()
        If Bar.A = 0 Then
            Bar.A = Math.PI * Bar.dia ^ 2 / 4
            If Deck.st > 0 Then Bar.Apm = Bar.A * 1000 / Deck.st
        End If
        getReinfMass(reinft)
        MinimumTransverseBar(AddBarReinf)
        Bar.Area_transv_reinf_concentr_load = AddBarReinf

        If stage <> "NORM" Then strix = ""
        log_input_data()
    End Sub

    ''' <summary>
    ''' Step 2: construction-stage loads, resistances, forces, deflection limits and unity factors.
    ''' </summary>
    Private Sub ConstructionStage(ByRef FAIL As Boolean)
        Dim load As Single
        Dim fail_reason As String = ""
        Dim va, vb, vc, vd, ve, vf, vg As Single
        Dim nospans As Integer = (Deck.Prop + 1) * SpanType

        CS.def = 0
        CS.def1 = 0
        CS.sigma_sag_sls = 0
        CS.sigma_hog_sls = 0
        calcLoads(conStage, load)

        chkV(FAIL, va, vb, vc, vd, ve, vf, vg, fail_reason)
        If FAIL Then
            lError_Code = &H800407F0
            lError_Message = fail_reason
            lError_Source = "Sub: Analyse Module: modANAL"
            Exit Sub
        End If
        CS.MrP = Deck.MrP
        CS.MrN = Deck.MrN

        If curProject.icode = design_code.BS5950 Then
            ConstructionForcesBS(nospans)
        Else
            ConstructionForcesEC(nospans, FAIL, fail_reason)
            If FAIL Then
                lError_Code = &H800407F1
                lError_Message = fail_reason
                lError_Source = "Sub: calcCSForces2 Module: modANAL2"
                Exit Sub
            End If
        End If

        lLoad.cdLnPcrit = Math.Min(Math.Min(Deck.Leff * 1000 / lLoad.cdLnP, lLoad.cdLAnP), Slab.h / 10)
        lLoad.cdLPcrit = Math.Min(Deck.Leff * 1000 / lLoad.cdL, lLoad.cdLA)

        ConstructionUnityFactors(nospans)
        log_int_forces()
    End Sub

    'BS 5950-6: forces by coefficients (or IEM for two equal bays); ponding when the deflection
    'without ponding exceeds the critical limit
    Private Sub ConstructionForcesBS(ByVal nospans As Integer)
        Dim load As Single
        Dim unequal As Boolean = (SpanType = spanType_index.stDOUBLEorCONTINUOUS And Math.Abs(SPAN1 - SPAN2) > 0.01)
        Dim iterative As Boolean = (nospans = 2 And AnOptions.IEMflag And Not unequal)

        double_equal.noruns = 1
        calcCSForces()
        If iterative Then Exit Sub

        CS.def1 = CS.def
        lLoad.cdLnPcrit = Math.Min(Math.Min(Deck.Leff * 1000 / lLoad.cdLnP, lLoad.cdLAnP), Slab.h / 10)
        If CS.def1 > lLoad.cdLnPcrit Then
            'ponding: 0.7 of the deflection as extra concrete over the whole span
            calcLoads(conStage, load)
            calcCSForces()
        End If
        If unequal Then
            'unequal bays: no redistribution
            CS.ManW = CS.Man
            CS.VaW = CS.Va
            CS.VaMW = CS.VaM
        End If
    End Sub

    'EN 1994-1-1 9.3.2 / EN 1993-1-3: envelope of the construction-stage arrangements
    Private Sub ConstructionForcesEC(ByVal nospans As Integer, ByRef FAIL As Boolean, ByRef fail_reason As String)
        Dim span_count, clear_span, Leff_C As Double
        Dim Map, RLP, xmP, ManW, Mapn, RLM, VaW, VaMW, VaWMaxReac, ManWMaxReac, VaMWMaxReac As Double
        Dim VaMMaxOverallShear, VAMWMaxIntermShear, ManWMaxIntermShear, ManSLS, VaSLSMaxHog, VaSLS As Double
        Dim ManSLSMaxReac, RcUP, defC_excl, defC, conc_incl_ponding, ponding, pd_max, Rmax As Double
        Dim isPondingApplied As Boolean
        Dim bay1, bay2 As Double

        calcCSLeff(SpanType, Deck.bearingW, Deck.h, SPAN, Deck.Prop, SupWidth, propWidth, span_count, clear_span, Leff_C)
        Deck.Leff = Leff_C
        Deck.clearSpan = clear_span

        'bay lengths between supports and props, the longer bay first
        bay1 = Math.Max(SPAN1, SPAN2) / (Deck.Prop + 1)
        bay2 = Math.Min(SPAN1, SPAN2) / (Deck.Prop + 1)
        If SpanType = spanType_index.stSINGLE Then bay2 = bay1

        calcCSForces2(bay1, bay2, bay1, Deck.Leff, Deck.Em * 1000 * Deck.Ix, Deck.Em * 1000 * Deck.Ixh, CS.Vr, Slab.rhoW, CS.MrN,
                      Deck.EIhog_k, Deck.EIhog_m, Europsf.gamg, Europsf.gamq, lLoad.dld + lLoad.reinft, lLoad.ilc, lLoad.ilc,
                      lLoad.dlc_no_ponding_unfact, nospans, Deck.Prop, Deck.Em, Deck.Ix,
                      Map, RLP, xmP, ManW, Mapn, RLM, VaW, VaMW, VaWMaxReac, ManWMaxReac, VaMWMaxReac, VaMMaxOverallShear,
                      VAMWMaxIntermShear, ManWMaxIntermShear, ManSLS, VaSLSMaxHog, VaSLS, ManSLSMaxReac, RcUP, defC_excl, defC,
                      conc_incl_ponding, ponding, FAIL, fail_reason, isPondingApplied, pd_max, curVersion, Rmax)
        If FAIL Then Exit Sub

        CS.Map = Map
        CS.RLP = RLP
        CS.xmP = xmP
        CS.ManW = ManW
        CS.MaPn = Mapn
        CS.RLM = RLM
        CS.VaW = VaW
        CS.VaMW = VaMW
        CS.VaWMaxReac = VaWMaxReac
        CS.ManWMaxReac = ManWMaxReac
        CS.VaMWMaxReac = VaMWMaxReac
        CS.VaMMaxOverallShear = VaMMaxOverallShear
        CS.VAMWMaxIntermShear = VAMWMaxIntermShear
        CS.ManWMaxIntermShear = ManWMaxIntermShear
        CS.ManSLS = ManSLS
        CS.VaSLSMaxHog = VaSLSMaxHog
        CS.VaSLS = VaSLS
        CS.ManSLSMaxReact = ManSLSMaxReac
        CS.RcUP = RcUP
        CS.def1 = defC_excl
        CS.def = defC
        CS.pdist = CShort(Math.Round(pd_max))
        CS.RaMaxEndReac = Rmax
        AnOptions.isPondingApplied = isPondingApplied
        If nospans = 1 Then CS.Va = RLP

        'concrete load as designed for: with ponding when it was applied
        If isPondingApplied Then
            SetConcreteLoads(conc_incl_ponding, ponding)
        Else
            SetConcreteLoads(lLoad.dlc_no_ponding_unfact, 0)
        End If
        CS.udlT = Europsf.gamg * (lLoad.dld + lLoad.reinft + lLoad.dlc) + Europsf.gamq * 2 * lLoad.ilc
    End Sub

    'construction-stage unity factors as the outputs and the reports read them
    Private Sub ConstructionUnityFactors(ByVal nospans As Integer)
        Dim Va1 As Single
        Dim unequal As Boolean = (SpanType = spanType_index.stDOUBLEorCONTINUOUS And Math.Abs(SPAN1 - SPAN2) > 0.01)
        Dim PwEnd As Single = IIf(CS.PwEnd > 0, CS.PwEnd, CS.Pw)

        ufs.aaP = CS.Map / CS.MrP
        ufs.ccEnd = CS.RaMaxEndReac / PwEnd

        If curProject.icode = design_code.BS5950 Then
            If nospans >= 2 And Not AnOptions.SimplySupportedCS Then Va1 = CS.Va / 2 Else Va1 = CS.Va
            If unequal Then
                ufs.aaN = CS.Man / CS.MrN
                ufs.bb = CS.VaM / CS.Vr
            Else
                ufs.aaN = CS.ManW / CS.MrN
                ufs.bb = Va1 / CS.Vr
            End If
            ufs.cc = CS.Va / CS.Pw
            If nospans <> 1 Then
                ufs.ee = (CS.VaW / CS.Pw + CS.ManW / CS.MrN) / 1.25
                ufs.ee1 = ufs.ee
                If unequal Then
                    ufs.dd = (CS.VaM / CS.Vr) ^ 2 + (CS.Man / CS.MrN) ^ 2
                ElseIf nospans = 2 Then
                    ufs.dd = (CS.VaW / 2 / CS.Vr) ^ 2 + (CS.ManW / CS.MrN) ^ 2
                Else
                    ufs.dd = (Va1 / CS.Vr) ^ 2 + (CS.ManW / CS.MrN) ^ 2
                End If
                ufs.dd1 = ufs.dd
            End If
        Else
            ufs.aaN = CS.ManW / CS.MrN
            If nospans > 1 Then
                ufs.bb = CS.VaMMaxOverallShear / CS.Vr
                ufs.cc = CS.VaWMaxReac / CS.Pw
                ufs.ee1 = (CS.VaW / CS.Pw + CS.ManW / CS.MrN) / webcrushUF
                ufs.ee2 = (CS.VaWMaxReac / CS.Pw + CS.ManWMaxReac / CS.MrN) / webcrushUF
                ufs.ee = Math.Max(ufs.ee1, ufs.ee2)
                'EN 1993-1-3 6.1.10: no interaction while the shear is at most half the resistance
                ufs.dd1 = 0
                ufs.dd2 = 0
                If CS.VaMW > 0.5 * CS.Vr Then ufs.dd1 = CS.ManW / CS.MrN + (1 - Deck.MfRd / Deck.MplRd) * (2 * CS.VaMW / CS.Vr - 1)
                If CS.VAMWMaxIntermShear > 0.5 * CS.Vr Then ufs.dd2 = CS.ManWMaxIntermShear / CS.MrN + (1 - Deck.MfRd / Deck.MplRd) * (2 * CS.VAMWMaxIntermShear / CS.Vr - 1)
                ufs.dd = Math.Max(ufs.dd1, ufs.dd2)
                'EN 1993-1-3 7.2: support interaction at serviceability
                ufs.i21 = (CS.VaSLSMaxHog / CS.Pw + CS.ManSLS / CS.MrN) / (0.9 * webcrushUF)
                ufs.i22 = (CS.VaSLS / CS.Pw + CS.ManSLSMaxReact / CS.MrN) / (0.9 * webcrushUF)
                ufs.i2 = Math.Max(ufs.i21, ufs.i22)
            Else
                ufs.bb = CS.Va / CS.Vr
                ufs.cc = CS.Va / CS.Pw
            End If
        End If
        ufs.aa = Math.Max(ufs.aaP, ufs.aaN)

        If CS.def1 > lLoad.cdLnPcrit Then
            ufs.ii = CS.def / lLoad.cdLPcrit
        Else
            ufs.ii = CS.def1 / lLoad.cdLnPcrit
        End If
    End Sub

    ''' <summary>
    ''' Unfactored loads of a stage in kN/m2. Construction stage (conStage): deck, wet concrete with
    ''' the ponding from the current CS.def (mm), screed, reinforcement. Normal stage: the concrete
    ''' is dry. load returns the total of the stage.
    ''' </summary>
    Public Sub calcLoads(ByVal stage As Integer, ByRef load As Single)
        Dim reinft As Double
        Dim ponding, wet As Double

        lLoad.dld = Deck.wt
        If Deck.deck_volume > 0 Then
            Slab.Vcd = Deck.deck_volume
        Else
            'concrete above the deck plus the ribs between the webs (trough at the bottom, crest gap at the top)
            Slab.Vcd = (Slab.h - Deck.h) / 1000 + Deck.h / 1000 * (Deck.wtr + Deck.st - Deck.wcr) / (2 * Deck.st)
        End If
        'gross concrete area per metre width (mm2/m), for the minimum mesh
        Slab.AcGross = Slab.Vcd * 1000000.0
        lLoad.dlc_no_ponding_unfact = Slab.Vcd * Slab.rhoW * 9.81 / 1000
        lLoad.ssd = Slab.hs / 1000 * Slab.RhoS * 9.81 / 1000
        getReinfMass(reinft)

        If stage = conStage Then
            calcLoads_ponding(Slab.rhoW, CS.def, lLoad.dlc_no_ponding_unfact, wet, ponding)
            SetConcreteLoads(wet, ponding)
            load = lLoad.dld + lLoad.dlc + lLoad.ilc + lLoad.reinft
        Else
            lLoad.dlc = lLoad.dlcD
            load = lLoad.dld + lLoad.dlc + lLoad.reinft + lLoad.ssd + lLoad.scs + lLoad.sfi + lLoad.ilo + lLoad.ilp
        End If
    End Sub

    ''' <summary> The wet concrete load of the construction stage with its ponding part; the dry load follows by density </summary>
    Private Sub SetConcreteLoads(ByVal wet As Double, ByVal ponding As Double)
        lLoad.dlcp = ponding
        lLoad.dlc_SuperPonding = wet
        lLoad.dlcW = wet
        lLoad.dlc = wet
        lLoad.dlcD = wet * Slab.rhoD / Slab.rhoW
    End Sub

    ''' <summary>
    ''' Ponding (BS 5950-4 / EN 1994-1-1 9.3.2(2)): extra concrete of 0.7 times the deflection defC_mm
    ''' over the whole span. rho_concrete in kg/m3; loads in kN/m.
    ''' </summary>
    Public Sub calcLoads_ponding(ByVal rho_concrete As Double, ByVal defC_mm As Double, ByVal wetConc As Double, ByRef load_incl_ponding As Double, ByRef ponding_component As Double)
        ponding_component = 0.7 * defC_mm / 1000 * rho_concrete * 9.81 / 1000
        load_incl_ponding = wetConc + ponding_component
    End Sub

    ''' <summary>
    ''' Construction-stage web shear resistance CS.Vr (kN/m) of the deck webs, from its yield (Vrv) and
    ''' buckling (Vrb) values, and the web crushing resistances CS.Pw and CS.PwEnd. BS 5950-6 5.3 or
    ''' EN 1993-1-3 6.1.5. Outputs a..g: web slant height, web angle sine, slenderness, shear strength,
    ''' Vrv, Vrb, Pw.
    ''' </summary>
    Public Sub chkV(ByRef FAIL As Boolean, ByRef a As Single, ByRef b As Single, ByRef c As Single, ByRef d As Single, ByRef e As Single, ByRef f As Single, ByRef g As Single, ByRef fail_reason As String)
        Dim sw, proj, sinphi, nwebs, lambda_w, fbv As Double

        FAIL = False
        fail_reason = ""
        If Deck.t <= 0 Or Deck.h <= 0 Or Deck.st <= 0 Or Deck.py <= 0 Then
            FAIL = True
            fail_reason = "Deck thickness, depth, pitch and yield strength must be greater than zero."
            CS.Vr = 0
            Exit Sub
        End If

        'web between the crest and trough flanges, two webs per pitch
        proj = Math.Abs(Deck.st - Deck.wtr - Deck.wcr) / 2
        sw = Math.Sqrt((Deck.h - Deck.t) ^ 2 + proj ^ 2)
        sinphi = (Deck.h - Deck.t) / sw
        nwebs = 2 * 1000 / Deck.st

        If curProject.icode = design_code.BS5950 Then
            'shear yield 0.6 py, shear buckling (1000 t / D)^2
            CS.pv_Renamed = 0.6 * Deck.py
            CS.pb = (1000 * Deck.t / sw) ^ 2
            fbv = Math.Min(CS.pv_Renamed, CS.pb)
            lambda_w = sw / Deck.t
        Else
            'EN 1993-1-3 Table 6.1, web without stiffening at the support
            lambda_w = 0.346 * sw / Deck.t * Math.Sqrt(Deck.py / (Deck.Em * 1000))
            CS.pv_Renamed = 0.58 * Deck.py
            If lambda_w <= 0.83 Then
                CS.pb = 0.58 * Deck.py
            ElseIf lambda_w < 1.4 Then
                CS.pb = 0.48 * Deck.py / lambda_w
            Else
                CS.pb = 0.67 * Deck.py / lambda_w ^ 2
            End If
            fbv = Math.Min(CS.pv_Renamed, CS.pb)
            If Europsf.gamm0 > 0 Then
                CS.pv_Renamed = CS.pv_Renamed / Europsf.gamm0
                CS.pb = CS.pb / Europsf.gamm0
                fbv = fbv / Europsf.gamm0
            End If
        End If
        'per metre width: sw * t * strength per web, times the webs per metre (kN/m)
        CS.Vrv = CS.pv_Renamed * sw * Deck.t * nwebs / 1000
        CS.Vrb = CS.pb * sw * Deck.t * nwebs / 1000
        CS.Vr = fbv * sw * Deck.t * nwebs / 1000

        CS.Pw = Deck.Pw
        CS.PwEnd = IIf(Deck.PwEnd > 0, Deck.PwEnd, Deck.Pw)

        a = sw : b = sinphi : c = lambda_w : d = fbv : e = CS.Vrv : f = CS.Vrb : g = CS.Pw
    End Sub

    ''' <summary>
    ''' Redistributes the hogging moment Man towards the hogging resistance Mr by at most pdlim_pct
    ''' percent, as long as the sagging moment, raised by half the reduction, stays within the
    ''' sagging resistance (CS.MrP, else Deck.MrP). The internal reaction VaW, the shear next to the
    ''' internal support VaMW and the end reaction RaW follow by equilibrium. Magnitudes; moments
    ''' and shears in the same units (Mr in the units of Man), leff in m. pd is the percentage.
    ''' </summary>
    Public Sub RedistributeBM(ByVal deck_prop As Integer, ByVal pdlim_pct As Single, ByVal leff As Double, ByVal Mr As Double, ByVal Map As Double, ByVal Man As Double, ByVal Va As Double, ByVal Ra As Double, ByVal VaM As Double, ByRef ManW As Double, ByRef VaW As Double, ByRef pd As Single, ByRef RaW As Double, ByRef VaMW As Double)
        Dim dM, MrP As Double

        MrP = IIf(CS.MrP > 0, CS.MrP, Deck.MrP)
        'the sagging resistance in the units of Mr (kNm or Nm)
        If Mr > 0 And Deck.MrN > 0 Then MrP = MrP * Mr / IIf(CS.MrN > 0, CS.MrN, Deck.MrN)

        dM = 0
        If Man > Mr And Man > 0 Then
            dM = Math.Min(Man - Mr, pdlim_pct / 100 * Man)
            dM = Math.Max(0, Math.Min(dM, 2 * (MrP - Map)))
        End If

        ManW = Man - dM
        If leff > 0 Then
            VaW = Va - 2 * dM / leff
            VaMW = VaM - dM / leff
            RaW = Ra + Math.Sign(Ra) * dM / leff
        Else
            VaW = Va
            VaMW = VaM
            RaW = Ra
        End If
        pd = IIf(Man > 0, 100 * dM / Man, 0)
    End Sub

    ''' <summary>
    ''' RedistributeBM on the construction-stage globals (kN, kNm), limited to pdlim percent.
    ''' </summary>
    Public Sub RedistributeBM_for_BMcheck()
        Dim ManW, VaW, VaMW, RaW As Double
        Dim pd As Single
        Dim MrN As Single = IIf(CS.MrN > 0, CS.MrN, Deck.MrN)

        RedistributeBM(Deck.Prop, pdlim, Deck.Leff, MrN, CS.Map, CS.Man, CS.Va, CS.RLP, CS.VaM, ManW, VaW, pd, RaW, VaMW)
        CS.ManW = ManW
        CS.VaW = VaW
        CS.VaMW = VaMW
        CS.pdist = CShort(Math.Round(pd))
    End Sub

End Module
