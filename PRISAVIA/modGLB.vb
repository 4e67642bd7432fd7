Option Strict Off
Option Explicit On

Imports lorvara_EC_CommonLib.lorvaraEurocodeLibrary.EC_slab_member_check

''' <summary>
''' Global working state of the engine: enums, constants, the input/result structures and the
''' scalars and arrays the analysis routines share. Public, because the C# callers write some
''' structure members directly.
''' </summary>
Public Module modGLB

#Region "Enums and constants"
    ''' <summary>
    ''' Names share values: BS5950 and OriginalPRISAVIA are both 0, and EC3_EC4 and EC2_2004 are
    ''' both 1. A test against either name of a pair therefore matches the same projects. The tests
    ''' pass 0 for BS 5950 runs and 1 for Eurocode runs.
    ''' </summary>
    Public Enum design_code
        BS5950 = 0
        OriginalPRISAVIA = 0
        EC3_EC4 = 1
        EC2_2004 = 1
    End Enum

    ''' <summary>
    ''' The older and newer names are aliases: stSINGLE and [Single] are both 1, and
    ''' stDOUBLEorCONTINUOUS and DoubleOrContinuous are both 2. Only Multiple has no second name.
    ''' The tests set 2 when a second span is given and 1 otherwise.
    ''' </summary>
    Public Enum spanType_index
        stSINGLE = 1
        stDOUBLEorCONTINUOUS = 2
        [Single] = 1
        DoubleOrContinuous = 2
        Multiple = 3
    End Enum

    Public Enum typeofdeck_index
        Deep_Deck = 0
        Shallow_Deck = 1
        CF100_Deck = 2
    End Enum

    Public Enum curVersion_index
        RichardLees = -1
        DALREBEX = 0
        BriveZa = 1
        Obtaro = 2
        DALREBEX_DeepDeckOnly = 3
        WELTATRO = 4
        ElmeTro = 5
        None = 99
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so an unset variable of this type, which holds 0, matches no member.
    ''' </summary>
    Public Enum en_load_combination
        EC_lc1 = 1
        EC_lc2 = 2
        EC_lc3_CaseB_Equipment1 = 3
        EC_lc3_CaseC_Equipment2 = 4
        EC_lc3_Equipment3 = 5
        EC_lc4 = 6
    End Enum

    Public Enum en_FireEuroMeth
        Eurocode_Standard_Method = 0
        UK_NCCI_Method = 1
        Eurocode_Fibre_Method = 2
    End Enum

    Public Enum en_SlabContinuity
        scSingle = 0
        scEnd = 1
        scInternal = 2
    End Enum

    ''' <summary>
    ''' Fibre is 0, so a field of this type that was never assigned reads as fibre. The fibre tests
    ''' set slab_reinfType to 0 explicitly.
    ''' </summary>
    Public Enum reinforcement_type
        rtFibre = 0
        rtMesh = 1
    End Enum

    ''' <summary>
    ''' L06_other holds 0 although it is listed last, so an unset locale reads as L06_other.
    ''' </summary>
    Public Enum en_locale
        L06_other = 0
        L01_UK = 1
        L02_NewZealand = 2
        L03_rest_of_the_world = 3
        L04_Ireland = 4
        L05_Netherlands = 5
    End Enum

    Public Enum en_EC_NADs
        SD_EC_UK = 0
        SD_EC_IE = 1
        SD_EC_NL = 2
    End Enum

    Public Enum DPROP
        ktRE_ENTRANT = 0
    End Enum

    'fire design methods (BS 5950-8): Fire.Meth
    Public Const stSimple As Single = 0
    ''' <summary>
    ''' Both are typed Single to match the Single field Fire.Meth they are compared with. The fibre
    ''' and fire-engineering tests set fire_Meth to 1.
    ''' </summary>
    Public Const stEngi As Single = 1

    'load stage selectors for calcLoads
    Public Const conStage As Integer = 1
    Public Const norStage As Integer = 2

    'rows available for additional loads (two rows per load)
    Public Const MaxLoadRows As Integer = 200
#End Region

#Region "Structures"
    Public Structure T_Project
        Public icode As design_code
        Public iLocale As en_locale
        Public iNAD As en_EC_NADs
        Public version As curVersion_index
    End Structure

    ''' <summary>
    ''' ALL and ALR are paired with the text arrays ALLt and ALRt, and their counts are in NUMALL
    ''' and NUMALR. The parallel-load read-back gives the kinds {Nothing, "S", "L"}, so rows start
    ''' at index 1 and index 0 stays empty.
    ''' </summary>
    Public Structure T_Load
        Public ALL(,) As Single
        Public ALLt() As String
        Public ALR(,) As Single
        Public ALRt() As String
        Public ilo, ilp, ilc, scs, sfi, NFL As Single
        ''' <summary>
        ''' These act as span ratios for deflection limits. In the ponding test the limit is
        ''' 3000/130 = 23.08 mm with cdL = 130, while the tests give 180 for the no-ponding case.
        ''' </summary>
        Public cdL, cdLA, cdLnP, cdLAnP, idL, idLA, tdL, tdLA As Single
        ''' <summary>
        ''' dlcp is the extra concrete from ponding. It stays 0 when the deflection is small. With
        ''' Ix = 5e5 the deflection of 24.906 mm exceeds h/10 = 13 mm, so 0.7 · 24.906 mm of 2400
        ''' kg/m3 concrete is added, which is 0.41046 kN/m2.
        ''' </summary>
        Public dld, dlc, dlcW, dlcp, dlcD, ssd, reinft As Single
        Public cdLnPcrit, cdLPcrit As Single
        Public dlc_SuperPonding, dlc_no_ponding_unfact As Single
        Public dlcP_case1, dlcP_case2, dlcP_case3 As Single
    End Structure

    Public Structure T_Deck
        ''' <summary>
        ''' Ix drives the construction deflection 5/384·g·L⁴/(E·Ix) with E = 210 kN/mm². For g =
        ''' 2.479552 kN/m2, L = 3 m and Ix = 1.5e6 this gives 8.30 mm.
        ''' </summary>
        Public Ap, Ape, Em, h, Ix, Ixh, Kr, Mr, MrN, MrP, MrNResidual, EIhog_k, EIhog_m As Single
        ''' <summary>
        ''' Under the Eurocodes, the construction-stage shear ratio the tests check is the end shear
        ''' divided by Pw.
        ''' </summary>
        Public Prop, Pw, PwEnd, py, pyR, pyFireMax, st, t, tau, tn, wcr, wt, wtr, yp, PNA As Single
        Public bearingW, intRadius, MfRd, MplRd, FibreDataRefYield, WCC As Single
        Public MP_lowerlimit, Interaction_limit, RP_factor, deck_volume As Single
        ''' <summary>
        ''' In the tests, value 2 gives the partial-connection resistance, which falls to the deck's
        ''' 6 kNm/m at the support.
        ''' </summary>
        Public LongShearMeth As Integer
        Public BendingWebCrushingMethod As Integer
        Public shutter As Boolean
        Public Name As String
        Public Leff, clearSpan, Ix_mean, Ix_dyn, Ix_Long As Single
        Public Ixh_h_case1, Ixh_s_case2, Ixh_sls_case3, xcrit As Single
        Public bR, class_Renamed, db, dc, dd, ds_M, ds_V, Fbar, Fcon, Fdeck, rho, z As Single
    End Structure

    Public Structure T_Slab
        Public alpha As Single
        Public class_Renamed As String
        Public fck, fcu, h, hs, rhoD, RhoS, rhoW, type As Single
        Public reinfType As reinforcement_type
        Public continuity As en_SlabContinuity
        ''' <summary>
        ''' The composite deflection uses the mean of Ixu and Ixc. In the normal-stage tests
        ''' (16.699e6 + 8.515e6)/2 gives 0.34785 mm per kPa over Le = 2.9 m.
        ''' </summary>
        Public Leff, clearSpan, Ixu, Ixc, Ix_mean, fctk05, fctk95 As Single
        Public Vcd, AcGross As Single
    End Structure

    Public Structure T_Fire
        Public Meth, prd, prdMax, Pro As Single
        Public FireEuroMeth As en_FireEuroMeth
        Public Cur_deck As String
        Public Cur_Sthk As Integer
        Public Cur_FR As Integer
        Public Cur_td As Single
        Public Cur_conc As String
        Public Cur_Fdos As Single
        Public Cur_dgrade As Single
        ''' <summary>
        ''' The fire imposed load is split into FIL1 and FIL2, with FIL1 scaled by the fire
        ''' combination factor (1 in the BS tests, 0.5 in the Eurocode tests). Ma = (SLW + FIL1 +
        ''' FIL2)·Leff²/8.
        ''' </summary>
        Public SLW, FIL1, FIL2, Ma, MposMax, FibreSpan As Single
        ''' <summary>
        ''' In the tests Leff = max(3 - 0.1, 3 - 0.15) = 2.9 m, the fire unity factor is Ma/Mr, and
        ''' upLift comes back as -1.
        ''' </summary>
        Public Leff, clearSpan, Msag, Mhog, Mr, ilo, ilp, upLift As Single
        ''' <summary>
        ''' For the single-span fibre test UF1 = w·3²/8 / 20, the 20 kNm being the largest sagging
        ''' moment in the table.
        ''' </summary>
        Public UF1, UF2, UF_bond, Span1, Span2, total_UDL As Single
        Public xi(), Mi(), di(), Ri() As Single
        Public mom(), Adj_mom(), ADefl(), curv(), eavv(), Force(), FBond(), Moment(), Rotation() As Single
    End Structure

    Public Structure T_CS
        ''' <summary>
        ''' def1 is the construction deflection before ponding and def is the deflection after it.
        ''' In the ponding test they are 24.906 and 29.03 mm. On a single span Map = w·L²/8.
        ''' </summary>
        Public def, def1, defP, Map, MaPn, Man, Va, VaM, RLM, RLP, xmP, RcUP, udlT, Vpr As Single
        Public sigma_sag_sls, sigma_hog_sls As Single
        Public def_Case1exclPond, def_Case1inclPond, def_Case2exclPond, def_Case2inclPond, def_Case3exclPond, def_Case3inclPond As Single
        Public VS, PwEnd, RaMaxEndReacPlastic As Single
        Public plastic_hinge_at_support As Boolean
        ''' <summary>
        ''' In the BS two-span test ManW equals Man. The hogging moment there is 0.125·(dead)·L²
        ''' plus 0.25 times a third of the construction load, times L².
        ''' </summary>
        Public ManW, VaW, VaMW, VaWMaxReac, ManWMaxReac, VaMWMaxReac, VaMMaxOverallShear As Single
        Public VAMWMaxIntermShear, ManWMaxIntermShear, ManSLS, VaSLSMaxHog, VaSLS, ManSLSMaxReact As Single
        Public RaMaxEndReac, ManPlastic, MapPlastic As Single
        Public MrP, MrN, MrN_Case1, MrN_Case2, Vr, Vrv, Vrb, Pw, pv_Renamed, pb As Single
        Public pdist As Short
        Public defSuperPonding As Single
    End Structure

    Public Structure T_NS
        ''' <summary>
        ''' In the BS single-span test MrP = 42.29 kNm/m from a 0.45 fcu stress block (dc 38.89, z
        ''' 80.56), and Map = w·2.9²/8.
        ''' </summary>
        Public Map, Man, Va, def, defA, defD, defpr, Av, MposMax, DiposMax, DAposMax, DDposMax, udlT, Lv As Single
        Public xi(), Mi(), Vi(), defii(), defAi(), defDi(), defPropRem() As Single
        Public MrP, Vr, VS, Vas, V_deck, V_bar, M_bar, V_stud As Single
        Public vc, v, VRc, VRp, tauRD, kv, eta As Single
        Public defP, Vpr, pv_Renamed, Map2_EC, Va2_EC As Single
    End Structure

    ''' <summary>
    ''' These are ratios of effect to resistance. A value above 1 fails, for example 29.03/23.08 =
    ''' 1.26 for the ponding deflection.
    ''' </summary>
    Public Structure T_UFS
        Public cs, Fire, sls_sigma_hog, sls_sigma_sag As Single
        Public aa, aaP, aaN, aaNResidual, bb, cc, ccEnd, dd, dd1, dd2, ee, ee1, ee2, ff, gg, hh As Single
        Public ii, i2, i21, i22, jj, kk, ll, mm, nn, oo, pp, MAX, ns, def, R_Case1, R_Case2 As Single
    End Structure

    Public Structure T_Mesh
        Public A, cover, py As Single
        ''' <summary>
        ''' An empty type makes the engine search for a mesh. When no mesh passes the fire check,
        ''' analyse still returns True and the fire ratio stays above 1.
        ''' </summary>
        Public type As String
        Public layer As Integer
        Public dia, wt, limitCover As Single
        Public CalculatedMesh As String
        Public msgDisplay As Boolean
    End Structure

    Public Structure T_Bar
        ''' <summary>
        ''' In the tests dia = 0 means no bar in the ribs, and dia = 1 asks for the smallest passing
        ''' bar. That bar's size comes back as text in CalculatedBar, for example "8".
        ''' </summary>
        Public A, Apm, dia, py, yr, wt As Single
        Public CalculatedBar As String
        Public Area_transv_reinf_concentr_load As Single
    End Structure

    Public Structure T_Stud
        Public dia As Single
        Public No As Short
        Public Use As Boolean
        Public pa, pa1, pa2 As Single
    End Structure

    Public Structure T_Punch
        ''' <summary>
        ''' Units follow the code. Under BS, 96 kN on a shearA of 86800 mm² gives punchVMax = 1.106
        ''' N/mm² against punchVdes = 0.676, a ratio of 1.636. Under the Eurocodes both are forces,
        ''' 90 kN against 44.34 kN.
        ''' </summary>
        Public ds, W_total, VS, shearA, punchVMax, punchVdes As Single
        ''' <summary>
        ''' Names the governing load, starting "Load 1" for the first point load.
        ''' </summary>
        Public failLoad As String
        Public loadType As Integer
    End Structure

    ''' <summary>
    ''' With dead 1.4 and live 1.6, the single-span construction load is 1.4·2.479552 + 1.6·1.5 =
    ''' 5.871 kN/m2, so the moment on 3 m is w·9/8 = 6.605 kNm/m.
    ''' </summary>
    Public Structure T_UKpsf
        Public dead, sdead, live, Fire As Single
    End Structure

    Public Structure T_Europsf
        ''' <summary>
        ''' The normal-stage tests expect the larger of 1.35G + 1.5·0.7·Q and 0.925·1.35G + 1.5Q.
        ''' For G = 3 and Q = 6 these give 10.35 and 12.75, so the second governs.
        ''' </summary>
        Public gamg, gamq, gamm0, gamm1, gamc, gams, gamma_VS, xi, psi0, psi1, psi2 As Single
        Public psi, psiS As Single
    End Structure

    Public Structure T_AnOptions
        Public IEMflag, PermanentFormwork, SimplySupportedCS, isPondingApplied As Boolean
    End Structure

    Public Structure T_FibreDetails
        Public novoMesh As Single
        Public iNovoMesh As Integer
    End Structure

    Public Structure T_FibreType
        Public c1, g1, m1, c4, g4, m4 As Double
    End Structure

    Public Structure T_Fibre
        Public Flag As Boolean
        Public Flag_modifyMRCurve As Boolean
    End Structure

    Public Structure T_ConcreteData
        Public class_Renamed As String
        Public fcu, fck, fctk05, fctk95 As Single
    End Structure

    ''' <summary>Results records of the Eurocode normal-stage member check.</summary>
    Public Class T_ResultsPIM
        ''' <summary>
        ''' The initializers run with each new T_ResultsPIM, so every instance owns four fresh
        ''' records. The global rslt_pim is still Nothing until it is assigned.
        ''' </summary>
        Public slab_res1_uls_lc1 As New EC_slab_PIM.pim_results_type
        Public slab_res2_uls_lc2 As New EC_slab_PIM.pim_results_type
        Public slab_res3_sls_deflection_imposed_occupancy_partitions As New EC_slab_PIM.pim_results_type
        Public slab_res6_fire As New EC_slab_PIM.pim_results_type
    End Class

    Public Class T_PunchShear
        Public nu_Rdmax, nu_Rdc, ShearA_conc, ShearA_control As Single
    End Class

    Public Class T_ShearResistCrossSection
        Public nu_min, bw, C_Rdc, k, rho_l, dp_mm As Single
    End Class

    Public Class T_LongitudinalShear
        Public P_pbRd As Single
    End Class

    ''' <summary>Intermediate values of the Eurocode normal-stage checks.</summary>
    Public Class T_ResultsIntermediate
        Public EC_NS_slab_Punch_shear As New T_PunchShear
        Public EC_NS_slab_Shear_resist_Cross_section As New T_ShearResistCrossSection
        Public EC_NS_slab_Longitudinal_shear As New T_LongitudinalShear
    End Class
#End Region

#Region "Structure globals"
    ''' <summary>
    ''' These structures are value types held as single module fields. Copying one into a local
    ''' makes a separate copy, so changes to the local do not reach the shared state.
    ''' </summary>
    Public curProject As T_Project
    Public lLoad As T_Load
    Public Deck As T_Deck
    Public Slab As T_Slab
    Public Fire As T_Fire
    Public CS As T_CS
    Public NS As T_NS
    Public ufs As T_UFS
    Public Mesh As T_Mesh
    Public Bar As T_Bar
    Public Stud As T_Stud
    Public Punch As T_Punch
    Public UKpsf As T_UKpsf
    Public Europsf As T_Europsf
    Public AnOptions As T_AnOptions
    Public FibreDetails As T_FibreDetails
    Public FibreType As T_FibreType
    Public Fibre As T_Fibre
    ''' <summary>
    ''' Both arrays are declared without bounds, so they are Nothing until something sizes them.
    ''' </summary>
    Public ConcreteData() As T_ConcreteData
    Public Europsfdata() As Single
    Public rslt_pim As T_ResultsPIM
    Public rslt_intermediate As T_ResultsIntermediate
    Public double_equal As Class_Analysis_3
    Public PrisaviaProject As PRISAVIA_DLL.PRISAVIA
#End Region

#Region "Scalars and arrays"
    'errors
    Public lError_Code As Integer
    ''' <summary>
    ''' When the deck thickness is 0, printCS returns False with a nonzero error code, and analyse
    ''' also returns False.
    ''' </summary>
    Public lError_Message As String
    Public lError_Source As String

    'copied from the properties
    Public typeofdeck As typeofdeck_index
    ''' <summary>
    ''' These are copied from the engine's properties. In the tests the span type is 1 when the
    ''' second span is 0 and 2 otherwise.
    ''' </summary>
    Public SpanType As spanType_index
    Public curVersion As curVersion_index
    Public conType As Short
    Public SPAN, SPAN1, SPAN2 As Single
    Public propWidth, SupWidth As Single
    Public pdlim, FBond_Lim, Vdove As Single

    'load counts
    Public NUMALL, NUMALR As Integer

    'graphics
    Public nPoints As Integer = 51
    ''' <summary>
    ''' CalcGraphics(n) in the tests gives the midspan value at index (n + 1) \ 2, which is 26 of 51
    ''' or 11 of 21, at 1.45 m on Le = 2.9 m. This implies the diagram arrays start at index 1.
    ''' </summary>
    Public nDiv As Integer

    'set by Main
    Public Ver, IssueDate, MyAppPath, envfile As String
    Public DataSaveD, AnFlag, InFlag, iStarting As Boolean

    'others
    Public bad_data As Integer
    Public ConcNo As Integer
    Public strix As String = ""
    Public UserselectedCalulateMinBar, UserselectedCalulateMinMesh, Call_Modify_MRCurve, OutputBendingDeflectionTable As Boolean
    Public Out_fibre As Boolean
    Public FIL, FIL1, FIL2 As Single

    'fibre fire data
    Public Phi(), Mom_Res(), eav(), DeckForce(), DMom() As Single
    ''' <summary>
    ''' Rows arrive through addFireFibreData as curvature (1/mm), moment, mean strain, deck force
    ''' and deck moment. In the single-span test the sagging peak read is -20e6 and the last row is
    ''' not read.
    ''' </summary>
    Public DataPts As Integer
    Public FireDataCount As Integer
    Public LA(), Mod_DForce(), Mod_DMom(), Mod_Mom() As Single

    'fire table
    Public FireDataArray(,) As Single

    'ABF, ssdesign, find_rots and Support_moment state
    Public nseg As Integer = 49
    Public segS, numPtL, numAD, found, Max_Stat, Bond_Stat, sign As Integer
    Public rw_pos() As Integer
    Public PtL(), PtWid(), locPtL() As Single
    Public ADL(), ADLWid(), ADL_start(), ADL_end() As Single
    Public Defln(), Ln() As Single
    Public xl, P_cen, PtL_mom, ADL_mom, SumPtLa, SumPtLb, SumADLa, SumADLb As Single
    Public ReactionA, ReactionB, ReactA_Tot, ReactB_Tot As Single
    Public Min_mom, Max_mom, Phi_Min_mom, Phi_Max_mom, Phi_max, max_strain As Single
    Public FindPhi, FindPhi_inc, FindPhi_prev, Def_prev, Defl_limit, Defl_max As Single
    Public Max_App_Mom, FForce_Max, BLen_Max, bond_len As Single
    ''' <summary>
    ''' These are module-level, so they keep their values from one analysis to the next unless
    ''' reset. The tests call reset() on each new engine.
    ''' </summary>
    Public MaxRot, High_Rot, Pass, LastStep, First_Pass, lastR, Limits, NoSolution, SagFail, HogFail, Single_Span As Boolean
    Public msg As String
    ''' <summary>
    ''' In the single-span fibre test FibreMaxSpanMom equals -w·L²/8, since sagging is negative as
    ''' in the moment-curvature table.
    ''' </summary>
    Public FibreMaxSupMom, FibreMaxSpanLoc, FibreMaxSpanMom, FibreForceinSteelDeck As Single
    Public FibreAppliedShear, FibreShearBondCapacity, FibreBondUnityFactor As Single

    'construction stage: combined web-crushing unity factor limit ("web_crushing_combined_uf")
    Public webcrushUF As Single = 1
#End Region

End Module
