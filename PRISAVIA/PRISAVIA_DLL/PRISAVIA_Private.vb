Option Strict Off
Option Explicit On
Imports lorvara_EC_CommonLib.lorvaraEurocodeTypes

Namespace PRISAVIA_DLL
Partial Public Class PRISAVIA
    Implements IGDAClass

    'settings
    Private ltypeofdeck As Integer
    Private lconType As Short
    Private lcurVersion As Integer
    Private lspanType As Integer
    ''' <summary>
    ''' Copied last in SetGlobalsFromProps into curProject.icode, which decides the CalcGraphics
    ''' branch: OriginalPRISAVIA or EC2_2004.
    ''' </summary>
    Private lcurProject_icode As Integer
    Private lLocale As Integer

    'geometry and options
    Private lFbond_Lim, lpdlim, lspan, lspan1, lspan2, lpropWidth, lsupwidth As Single

    'bar
    Private lbar_a, lbar_apm, lbar_dia, lbar_py, lbar_yr As Single

    'deck
    Private ldeck_shutter As Boolean
    Private ldeck_simplySupported As Boolean
    Private ldeck_longShearMeth As Integer
    Private ldeck_BendingWebCrushingMethod As Integer
    ''' <summary>
    ''' The l-prefixed inputs reach the working structures only through SetGlobalsFromProps. analyse
    ''' and printCS call it, so a changed value takes effect on their next run.
    ''' </summary>
    Private ldeck_ap, ldeck_ape, ldeck_bearingW, ldeck_EIhog_k, ldeck_EIhog_m, ldeck_Em, ldeck_FibreDataRefYield As Single
    Private ldeck_h, ldeck_Interaction_limit, ldeck_intRadius, ldeck_Ix, ldeck_Ixh, ldeck_Kr, ldeck_MfRd As Single
    Private ldeck_MP_lowerlimit, ldeck_MplRd, ldeck_Mr, ldeck_MrN, ldeck_MrNResidual, ldeck_MrP, ldeck_PNA As Single
    Private ldeck_Prop, ldeck_Pw, ldeck_PwEnd, ldeck_py, ldeck_pyFireMax, ldeck_pyR, ldeck_RP_factor As Single
    Private ldeck_st, ldeck_t, ldeck_tauuRD, ldeck_tn, ldeck_volume, ldeck_WCC, ldeck_wcr, ldeck_wt, ldeck_wtr As Single
    Private ldeck_xcrit, ldeck_yp As Single

    'slab
    Private lslab_alpha, lslab_fck, lslab_fcu, lslab_h, lslab_hs, lslab_rhoD, lslab_RhoS, lslab_rhoW, lslab_type As Single
    Private lslab_class As String
    Private lslab_reinfType As Integer

    'fire and fibre
    Private lfire_Meth, lfire_prd, lfire_prdmax, lfire_Pro As Single
    Private lfibre_dosage As Integer

    'mesh
    Private lmesh_A, lmesh_cover, lmesh_py As Single
    Private lmesh_type As String
    Private lmesh_layer As Integer

    'stud
    Private lstud_dia As Single
    Private lstud_no As Short
    Private lstud_use As Boolean

    'loads
    Private llLoad_ilo, llLoad_ilp, llLoad_scs, llLoad_sfi, llLoad_NFL, llLoad_cdL, llLoad_cdLA As Single
    Private llLoad_cdLnP, llLoad_cdLAnP, llLoad_idL, llLoad_idLA, llLoad_tdL, llLoad_tdLA As Single

    'partial factors
    Private lpsf_dead, lpsf_FIRE, lpsf_live, lpsf_sdead As Single
    Private lEuropsf_gamma_G, lEuropsf_gamma_Q, lEuropsf_gamma_M0, lEuropsf_gamma_M1, lEuropsf_gamma_C As Single
    Private lEuropsf_gamma_S, lEuropsf_gamma_VS, lEuropsf_xi, lEuropsf_psi0, lEuropsf_psi1, lEuropsf_psi2 As Single

    'others
    Private lCS_VS As Single
    ''' <summary>
    ''' SetGlobalsFromProps copies this into Call_Modify_MRCurve. reset separately sets
    ''' Fibre.Flag_modifyMRCurve to False.
    ''' </summary>
    Private lRun_ModifyMRCurve As Boolean
    Private lVdove As Single
    Private liem_flag As Boolean

    'stored outputs
    Private lout_Max_Stat, lout_Fire_Span1, lout_Fire_Span2, lout_Fire_Force, lout_Fire_FBond, lout_Fire_UF_bond As Single
    Private lout_Fire_Adj_mom, lout_Slabdata_Frequency, lout_Bond_Stat, lout_sigma_sag_sls, lout_sigma_hog_sls As Single

    'flags and state
    Private AnalyseCalledFlag, PrintCSCalledFlag, PrintNSCalledFlag, CalcGraphicsCalledFlag As Boolean
    ''' <summary>
    ''' printNS and a CalcGraphics re-analysis set InitFlag. Of the code shown, only printNS sets
    ''' the second flag.
    ''' </summary>
    Private InitFlag, GlobalVariablesWereSetFromInputPropertiesFlag As Boolean
    Private NumberOfGraphicsPoints As Integer
    ''' <summary>
    ''' Reset to 10 and 3 before the Fire arrays are sized, so Fire.xi gets 11 slots and Fire.Ri
    ''' gets 4.
    ''' </summary>
    Private FireCalcPoints As Integer = 10
    Private FireCalcRPoints As Integer = 3
    ''' <summary>
    ''' index_all and index_alr point at the next free 1-based row, and analyse takes NUMALL and
    ''' NUMALR as one less than them.
    ''' </summary>
    Private index_all, index_alr, index_point As Integer
    ''' <summary>
    ''' Flat fire input, ten values per row, with lFireDataArrayCounter counting the rows.
    ''' </summary>
    Private lFireDataArray() As Single
    Private lFireDataArrayCounter As Integer
    ''' <summary>
    ''' CalcGraphics fills these. The OriginalPRISAVIA branch writes indexes 1 to NumberOfPoints,
    ''' while EC2_2004 writes 0 to NumberOfPoints - 1 and alone fills tMPlRda.
    ''' </summary>
    Private tMa(), tVa(), Positiona(), DefTa(), tMPlRda() As Single

    ''' <summary>
    ''' Sets every input and output to its default, re-creates the global working state and
    ''' clears the load, fire and fibre data, so that nothing from an earlier design carries over.
    ''' </summary>
    Public Sub reset()
        'inputs: settings and geometry
        ltypeofdeck = 0
        lconType = 0
        lcurVersion = 0
        lspanType = spanType_index.stSINGLE
        lcurProject_icode = design_code.BS5950
        lLocale = 0
        lFbond_Lim = 0 : lpdlim = 0 : lspan = 0 : lspan1 = 0 : lspan2 = 0 : lpropWidth = 0 : lsupwidth = 0

        'bar
        lbar_a = 0 : lbar_apm = 0 : lbar_dia = 0 : lbar_py = 0 : lbar_yr = 0

        'deck (Em in kN/mm2; the inputs C# never sets keep these values)
        ldeck_shutter = False
        ldeck_simplySupported = False
        ldeck_longShearMeth = 0
        ldeck_BendingWebCrushingMethod = 0
        ldeck_ap = 0 : ldeck_ape = 0 : ldeck_bearingW = 0 : ldeck_EIhog_k = 0 : ldeck_EIhog_m = 0
        ' Em is the only deck value reset to something other than zero or False.
        ldeck_Em = 210
        ldeck_FibreDataRefYield = 0 : ldeck_h = 0 : ldeck_Interaction_limit = 0 : ldeck_intRadius = 0
        ldeck_Ix = 0 : ldeck_Ixh = 0 : ldeck_Kr = 0 : ldeck_MfRd = 0 : ldeck_MP_lowerlimit = 0 : ldeck_MplRd = 0
        ldeck_Mr = 0 : ldeck_MrN = 0 : ldeck_MrNResidual = 0 : ldeck_MrP = 0 : ldeck_PNA = 0 : ldeck_Prop = 0
        ldeck_Pw = 0 : ldeck_PwEnd = 0 : ldeck_py = 0 : ldeck_pyFireMax = 0 : ldeck_pyR = 0 : ldeck_RP_factor = 0
        ldeck_st = 0 : ldeck_t = 0 : ldeck_tauuRD = 0 : ldeck_tn = 0 : ldeck_volume = 0 : ldeck_WCC = 0
        ldeck_wcr = 0 : ldeck_wt = 0 : ldeck_wtr = 0 : ldeck_xcrit = 0 : ldeck_yp = 0

        'slab
        lslab_alpha = 0 : lslab_fck = 0 : lslab_fcu = 0 : lslab_h = 0 : lslab_hs = 0
        lslab_rhoD = 0 : lslab_RhoS = 0 : lslab_rhoW = 0 : lslab_type = 0
        lslab_class = ""
        lslab_reinfType = reinforcement_type.rtMesh

        'fire, fibre, mesh, stud
        lfire_Meth = 0 : lfire_prd = 0 : lfire_prdmax = 0 : lfire_Pro = 0
        lfibre_dosage = 0
        lmesh_A = 0 : lmesh_cover = 0 : lmesh_py = 0
        lmesh_type = ""
        lmesh_layer = 0
        lstud_dia = 0 : lstud_no = 0 : lstud_use = False

        'loads
        llLoad_ilo = 0 : llLoad_ilp = 0 : llLoad_scs = 0 : llLoad_sfi = 0 : llLoad_NFL = 0
        llLoad_cdL = 0 : llLoad_cdLA = 0 : llLoad_cdLnP = 0 : llLoad_cdLAnP = 0
        llLoad_idL = 0 : llLoad_idLA = 0 : llLoad_tdL = 0 : llLoad_tdLA = 0

        'partial factors
        lpsf_dead = 0 : lpsf_FIRE = 0 : lpsf_live = 0 : lpsf_sdead = 0
        lEuropsf_gamma_G = 0 : lEuropsf_gamma_Q = 0 : lEuropsf_gamma_M0 = 0 : lEuropsf_gamma_M1 = 0
        lEuropsf_gamma_C = 0 : lEuropsf_gamma_S = 0 : lEuropsf_gamma_VS = 0 : lEuropsf_xi = 0
        lEuropsf_psi0 = 0 : lEuropsf_psi1 = 0 : lEuropsf_psi2 = 0

        'others and stored outputs
        lCS_VS = 0
        lRun_ModifyMRCurve = False
        lVdove = 0
        liem_flag = False
        lout_Max_Stat = 0 : lout_Fire_Span1 = 0 : lout_Fire_Span2 = 0 : lout_Fire_Force = 0 : lout_Fire_FBond = 0
        lout_Fire_UF_bond = 0 : lout_Fire_Adj_mom = 0 : lout_Slabdata_Frequency = 0 : lout_Bond_Stat = 0
        lout_sigma_sag_sls = 0 : lout_sigma_hog_sls = 0

        'flags and counters
        AnalyseCalledFlag = False
        PrintCSCalledFlag = False
        PrintNSCalledFlag = False
        CalcGraphicsCalledFlag = False
        InitFlag = False
        GlobalVariablesWereSetFromInputPropertiesFlag = False
        NumberOfGraphicsPoints = 0
        FireCalcPoints = 10
        FireCalcRPoints = 3
        ' Starting at 1 leaves row 0 of the load tables unused, and a following analyse counts
        ' zero loads.
        index_all = 1
        index_alr = 1
        index_point = 1
        ' The graphics arrays stay Nothing until CalcGraphics rebuilds them.
        Erase tMa, tVa, Positiona, DefTa, tMPlRda

        ' Fire rows pile up across addFireData and addFireFibreData calls until one of these
        ' clears them.
        ClearFireData()
        ClearFireFibreData()

        'global working state
        curProject = New T_Project
        lLoad = New T_Load
        Deck = New T_Deck
        Slab = New T_Slab
        Fire = New T_Fire
        CS = New T_CS
        NS = New T_NS
        ufs = New T_UFS
        Mesh = New T_Mesh
        Bar = New T_Bar
        Stud = New T_Stud
        Punch = New T_Punch
        UKpsf = New T_UKpsf
        Europsf = New T_Europsf
        AnOptions = New T_AnOptions
        FibreDetails = New T_FibreDetails
        FibreType = New T_FibreType
        Fibre = New T_Fibre
        Fibre.Flag_modifyMRCurve = False

        ' CalcGraphics compares a requested point count with nPoints to decide on re-analysis. The
        ' NS arrays below are sized from it, so 51 gives indexes 0 to 51.
        modGLB.nPoints = 51
        ' While these stay 0, getParallelLoad and getPerpendicularLoad return no rows until
        ' analyse sets them.
        modGLB.NUMALL = 0
        modGLB.NUMALR = 0
        modGLB.strix = ""
        lError_Code = 0
        lError_Message = ""
        lError_Source = ""
        modGLB.Out_fibre = False
        ' calculateBarDia and calculateMesh never turn these off once they are True, so reset is
        ' the only place shown that clears them.
        modGLB.UserselectedCalulateMinBar = False
        modGLB.UserselectedCalulateMinMesh = False
        modGLB.webcrushUF = 1

        modGLB.double_equal = New Class_Analysis_3
        modGLB.double_equal.noruns = 1
        ' EC2_2004 CalcGraphics reads rslt_pim, so it has nothing valid until an analysis fills
        ' these fresh containers.
        modGLB.rslt_pim = New T_ResultsPIM
        modGLB.rslt_intermediate = New T_ResultsIntermediate

        'allocations
        ReDim lLoad.ALL(MaxLoadRows, 15)
        ReDim lLoad.ALLt(MaxLoadRows)
        ReDim lLoad.ALR(MaxLoadRows, 15)
        ReDim lLoad.ALRt(MaxLoadRows)
        ' The sizes come from the counts just reset above, for example 10 giving indexes 0 to 10.
        ReDim Fire.xi(FireCalcPoints), Fire.Mi(FireCalcPoints), Fire.di(FireCalcPoints)
        ReDim Fire.Ri(FireCalcRPoints)
        ReDim Fire.mom(nseg), Fire.Adj_mom(nseg), Fire.ADefl(nseg), Fire.curv(nseg), Fire.eavv(nseg)
        ReDim Fire.Force(nseg), Fire.FBond(nseg), Fire.Moment(nseg), Fire.Rotation(nseg)
        ' With nPoints 51, indexes 1 to 51 exist for the direct 51-point read in CalcGraphics.
        ReDim NS.xi(nPoints), NS.Mi(nPoints), NS.Vi(nPoints), NS.defii(nPoints), NS.defAi(nPoints), NS.defDi(nPoints)
        ReDim NS.defPropRem(nPoints)
        ReDim Defln(nseg), Ln(nseg), rw_pos(1)

        ' outputReset runs last, once the new working structures are in place.
        outputReset()
    End Sub
End Class
End Namespace
