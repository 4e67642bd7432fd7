' Exposes the PRISAVIA analysis to COM callers as properties over shared module state. Most
' writable properties only stage a value in an l-prefixed field. analyse and printCS copy those
' fields into modGLB's Deck, Slab, Fire, Mesh, Bar, Stud, lLoad and partial-factor records through
' SetGlobalsFromProps, so the analysis globals see a change once one of those calls runs.
' Properties with Friend setters, and most read-only ones, read modGLB results directly with no
' check that an analysis ran. The indexed tM, tV, DefT, Position and tMplRd read arrays that a
' successful CalcGraphics fills, and every failure is reported through the shared modGLB error
' fields.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports lorvara_EC_CommonLib.lorvaraEurocodeTypes
Imports lorvara_EC_CommonLib.lorvaraEurocodeSupportCalcs


Namespace PRISAVIA_DLL
<ComVisible(True), ClassInterface(ClassInterfaceType.None), ProgId("LORVARA.GDADLL2"), Guid("8c0f7ee9-dbe3-418f-81f6-e96fedbd773b")> _
Partial Public Class PRISAVIA

    ''' <summary>
    ''' Returns the most recent numeric error code raised by the PRISAVIA class.
    ''' </summary>
    Public Property Error_Code() As Integer
        Get
            ' The error state lives in modGLB rather than on this instance, so every PRISAVIA object
            ' reports the last error raised through any of them. COM clients can only read it,
            ' because the setters are Friend.
            Error_Code = modGLB.lError_Code
        End Get
        Friend Set(ByVal Value As Integer)
            ' Internal code writes this either through the Friend setter or straight into
            ' modGLB.lError_Code. ClearErrorProps zeroes it at the start of most methods and
            ' validating setters, so it describes only the latest such call and never accumulates
            ' earlier failures.
            modGLB.lError_Code = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the most recent error description raised by the PRISAVIA class.
    ''' </summary>
    Public Property Error_Message() As String
        Get
            ' Empty after ClearErrorProps. Failing paths fill it from Err.Description when an On
            ' Error handler caught a runtime error, or with fixed text that names the valid range
            ' or the call that must come first.
            Error_Message = modGLB.lError_Message
        End Get
        Friend Set(ByVal Value As String)
            modGLB.lError_Message = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the most recent component source that raised an error in the PRISAVIA class.
    ''' </summary>
    Public Property Error_Source() As String
        Get
            ' Holds labels such as "Method: addParallelLoad", "Property: tV" or "Function ns_xi".
            ' The ns_ functions use a space where the others use a colon, so a caller parsing the
            ' label should not rely on a single separator.
            Error_Source = modGLB.lError_Source
        End Get
        Friend Set(ByVal Value As String)
            modGLB.lError_Source = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the current PRISAVIA project instance.
    ''' </summary>
    Public ReadOnly Property PrisaviaProject() As PRISAVIA
        Get
            ' Returns whichever instance ran its constructor last, because each New overwrites
            ' modGLB.PrisaviaProject.
            PrisaviaProject = modGLB.PrisaviaProject
        End Get
    End Property


    ''' -------------------------------------------------------------------
    ''' <summary>
    ''' Creates a new instance of the PRISAVIA class, and assigns reference to the new instance to the GlobalProjectVariable in module modGLB.
    ''' This enables the GlobalProjectVariable to be used from within modules by the code.
    ''' </summary>
    ''' <remarks></remarks>
    ''' -------------------------------------------------------------------
    Public Sub New()
        'Reset Function sets all variables/properties to a known state.
        'The detailed coding is contained within each separate module
        index_all = 1
        ' Both load counters start at 1 because the add-load methods write the row at the current
        ' index and then advance it. analyse then sets NUMALL and NUMALR to index - 1, so with no
        ' loads added both counts are 0, which CalcGraphics treats as the unloaded case.
        index_alr = 1
        index_point = 1
        reset()

        modGLB.PrisaviaProject = Me
    End Sub


    ''' <summary>
    ''' Returns the design plastic moment resistance at graphics point Index
    ''' </summary>
    Public ReadOnly Property tMplRd(ByVal Index As Integer) As Single
        Get
            ' Clearing first means a successful read also wipes any error an earlier call left. A
            ' caller must read Error_Code straight after the call it cares about.
            ClearErrorProps()
            ' CalcGraphics sets this flag only at its successful end. analyse, printCS and printNS
            ' clear it when they fail, so the arrays below are read only after a completed
            ' graphics run.
            If Not CalcGraphicsCalledFlag Then
                tMplRd = 0
                lError_Code = &H800407D9
                lError_Message = "CalcGraphics method should be called before accessing this property."
                lError_Source = "Property: tMplRd"
                Exit Property
            End If
            ' Callers index from 1. After CalcGraphics(51) the valid range is 1 to 51; 0 or 52
            ' return 0 and set the out-of-range error.
            If (Index < 1) Or (Index > NumberOfGraphicsPoints) Then
                tMplRd = 0
                lError_Code = &H800407DA
                lError_Message = "Index is out of range: 1-" & NumberOfGraphicsPoints & "."
                lError_Source = "Property: tMplRd"
                Exit Property
            End If
            ' Under EC2_2004, CalcGraphics sizes tMPlRda from 0 to NumberOfPoints - 1 and stores
            ' each resistance negated, so Index 1 reads element 0. OriginalPRISAVIA never fills
            ' that array and gets 0 here. Any other icode matches no case, so the property keeps
            ' its default of 0.
            Select Case curProject.icode
                Case design_code.OriginalPRISAVIA
                    tMplRd = 0
                Case design_code.EC2_2004
                    tMplRd = tMPlRda(Index - 1)
            End Select
        End Get
    End Property

    ''' <summary>
    '''  Returns the Vertical Shear Force at position index (computation intensive)
    ''' </summary>
    Public ReadOnly Property tV(ByVal Index As Integer) As Single
        Get
            ClearErrorProps()
            If Not CalcGraphicsCalledFlag Then
                tV = 0
                lError_Code = &H800407D7
                lError_Message = "CalcGraphics method should be called before accessing this property."
                lError_Source = "Property: tV"
                Exit Property
            End If
            ' The range check runs before the design-code switch, so an out-of-range index is
            ' reported even for a code that would have returned 0.
            If Index < 1 Or Index > NumberOfGraphicsPoints Then
                tV = 0
                lError_Code = &H800407D8
                lError_Message = "Index is out of range: 1-" & NumberOfGraphicsPoints & "."
                lError_Source = "Property: tV"
                Exit Property
            End If
            Select Case curProject.icode
                Case design_code.OriginalPRISAVIA
                    ' Under OriginalPRISAVIA, CalcGraphics fills the arrays from element 1, so the
                    ' caller's index maps straight across. Under EC2_2004 they start at 0.
                    tV = tVa(Index)
                ' For EC2_2004, CalcGraphics took these shears from the second ULS case when NS.Va
                ' equals NS.Va2_EC, and from the first case otherwise. The value therefore follows
                ' whichever case the analysis left in NS.Va.
                Case design_code.EC2_2004
                    tV = tVa(Index - 1)
            End Select
        End Get
    End Property

    ''' <summary>
    '''  Returns the Sagging (+ve) or Hogging (-ve) moment at position index (computation intensive).
    ''' </summary>
    Public ReadOnly Property tM(ByVal Index As Integer) As Single
        Get
            ClearErrorProps()
            If Not CalcGraphicsCalledFlag Then
                tM = 0
                lError_Code = &H800407D9
                lError_Message = "CalcGraphics method should be called before accessing this property."
                lError_Source = "Property: tM"
                Exit Property
            End If
            If Index < 1 Or Index > NumberOfGraphicsPoints Then
                tM = 0
                lError_Code = &H800407DA
                lError_Message = "Index is out of range: 1-" & NumberOfGraphicsPoints & "."
                lError_Source = "Property: tM"
                Exit Property
            End If
            Select Case curProject.icode
                Case design_code.OriginalPRISAVIA
                    ' In the loaded OriginalPRISAVIA cases, CalcGraphics stored the analysis
                    ' moment with its sign flipped (-NS.Mi or the negated interpolation). The
                    ' unloaded case instead stores NS.Va/L·a² − NS.Va·a directly.
                    tM = tMa(Index)
                Case design_code.EC2_2004
                    ' Element Index - 1 holds the interpolated M_des, negated. It comes from the
                    ' second ULS case when NS.Map equals NS.Map2_EC, otherwise from the first.
                    tM = tMa(Index - 1)
            End Select
        End Get
    End Property

    ''' <summary>
    '''  Returns the deflections at position index (computation intensive).
    ''' </summary>
    Public ReadOnly Property DefT(ByVal Index As Integer) As Single
        Get
            ClearErrorProps()
            If Not CalcGraphicsCalledFlag Then
                DefT = 0
                lError_Code = &H800407DB
                lError_Message = "CalcGraphics method should be called before accessing this property."
                lError_Source = "Property: DefT"
                Exit Property
            End If
            If Index < 1 Or Index > NumberOfGraphicsPoints Then
                DefT = 0
                lError_Code = &H800407DC
                lError_Message = "Index is out of range: 1-" & NumberOfGraphicsPoints & "."
                lError_Source = "Property: DefT"
                Exit Property
            End If
            Select Case curProject.icode
                Case design_code.OriginalPRISAVIA
                    ' The sign flip happens here, not in CalcGraphics, so a DefTa entry of +2.5 is
                    ' returned as -2.5.
                    DefT = -DefTa(Index)
                Case design_code.EC2_2004
                    ' Under EC2_2004, DefTa already holds the interpolated sum of defii, defAi and
                    ' defPropRem multiplied by 1000. An interpolated sum of 0.004 is therefore
                    ' returned as -4.
                    DefT = -DefTa(Index - 1)
            End Select
        End Get
    End Property

    ''' <summary>
    '''  Returns the position along the span at position index (computation intensive).
    ''' </summary>
    Public ReadOnly Property Position(ByVal Index As Integer) As Single
        Get
            ClearErrorProps()
            If Not CalcGraphicsCalledFlag Then
                Position = 0
                lError_Code = &H800407DD
                lError_Message = "CalcGraphics method should be called before accessing this property."
                lError_Source = "Property: Position"
                Exit Property
            End If
            If Index < 1 Or Index > NumberOfGraphicsPoints Then
                Position = 0
                lError_Code = &H800407DE
                lError_Message = "Index is out of range: 1-" & NumberOfGraphicsPoints & "."
                lError_Source = "Property: Position"
                Exit Property
            End If
            Select Case curProject.icode
                Case design_code.OriginalPRISAVIA
                    ' CalcGraphics set Positiona(k) = Leff/(n−1)·(k−1). With Slab.Leff 3000 and 51
                    ' points, Index 26 gives 3000/50·25 = 1500.
                    Position = Positiona(Index)
                Case design_code.EC2_2004
                    ' These positions come from interpolating the SLS deflection element centroids
                    ' against themselves at the evenly spaced xi_mm points, with element 0 at the
                    ' start of the span.
                    Position = Positiona(Index - 1)
            End Select
        End Get
    End Property

    ''' <summary>
    '''  Returns the fire xi at the index in the range 1 to the number of calculated fire points
    ''' </summary>
    Public ReadOnly Property Fire_xi(ByVal Index As Integer) As Single
        Get
            ClearErrorProps()
            ' The bound is FireCalcPoints, a count held apart from the Fire.xi array itself. An
            ' index inside that range is read from the array starting at element 1.
            If (Index < 1 Or Index > FireCalcPoints) Then
                Fire_xi = 0
                lError_Code = &H800407DF
                lError_Message = "Index is out of range: 1-" & FireCalcPoints & "."
                lError_Source = "Property: Fire_xi"
                Exit Property
            End If
            ' A Nothing array returns 0 without setting any error, so Error_Code alone cannot tell
            ' an unfilled array from a genuine zero.
            If Fire.xi Is Nothing Then
                Fire_xi = 0
            Else
                Fire_xi = Fire.xi(Index)
            End If
        End Get
    End Property

    ''' <summary>
    '''  Returns the fire Mi at the index in the range 1 to the number of calculated fire points
    ''' </summary>
    Public ReadOnly Property Fire_Mi(ByVal Index As Integer) As Single
        Get
            ClearErrorProps()
            ' Uses the same FireCalcPoints bound as Fire_xi and Fire_di, so the three are read as
            ' parallel arrays with one shared index range.
            If (Index < 1 Or Index > FireCalcPoints) Then
                Fire_Mi = 0
                lError_Code = &H800407E0
                lError_Message = "Index is out of range: 1-" & FireCalcPoints & "."
                lError_Source = "Property: Fire_Mi"
                Exit Property
            End If
            If Fire.Mi Is Nothing Then
                Fire_Mi = 0
            Else
                Fire_Mi = Fire.Mi(Index)
            End If
        End Get
    End Property

    ''' <summary>
    '''  Returns the fire deflection at the index in the range 1 to the number of calculated fire points
    ''' </summary>
    Public ReadOnly Property Fire_di(ByVal Index As Integer) As Single
        Get
            ClearErrorProps()
            If (Index < 1 Or Index > FireCalcPoints) Then
                Fire_di = 0
                lError_Code = &H800407E1
                lError_Message = "Index is out of range: 1-" & FireCalcPoints & "."
                lError_Source = "Property: Fire_di"
                Exit Property
            End If
            If Fire.di Is Nothing Then
                Fire_di = 0
            Else
                Fire_di = Fire.di(Index)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the fibre span of the fire design
    ''' </summary>
    <ComVisible(True)> Public ReadOnly Property Fire_FibreSpan() As Single
        Get
            ' Reads Fire.FibreSpan without clearing the error fields, unlike the indexed fire
            ' properties, so Error_Code still shows any earlier failure after this call.
            Fire_FibreSpan = Fire.FibreSpan
        End Get
    End Property


    ''' <summary>
    '''  Returns the fire Ri at the index in the range 1 to the number of calculated fire points
    ''' </summary>
    Public ReadOnly Property Fire_Ri(ByVal Index As Integer) As Single
        Get
            ClearErrorProps()
            ' Bounded by FireCalcRPoints rather than FireCalcPoints, so its valid range can differ
            ' from that of Fire_xi, Fire_Mi and Fire_di.
            If (Index < 1 Or Index > FireCalcRPoints) Then
                Fire_Ri = 0
                lError_Code = &H800407E2
                lError_Message = "Index is out of range: 1-" & FireCalcRPoints & "."
                lError_Source = "Property: Fire_Ri"
                Exit Property
            End If
            If Fire.Ri Is Nothing Then
                Fire_Ri = 0
            Else
                Fire_Ri = Fire.Ri(Index)
            End If
        End Get
    End Property

    'store real results for easy access.
    <ComVisible(True)> Public ReadOnly Property FibreMaxSupMom() As Single
        Get
            ' This getter and the other Fibre… and Max_/Min_mom getters return modGLB values as
            ' they stand at the moment of the call. They apply no flag or range check and do not
            ' touch the error fields.
            FibreMaxSupMom = modGLB.FibreMaxSupMom
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property Max_mom() As Single
        Get
            Max_mom = modGLB.Max_mom
        End Get
    End Property

    ''' <summary>
    '''  Returns fire UF2 for fibre design
    ''' </summary>
    <ComVisible(True)> Public ReadOnly Property Fire_UF2() As Single
        Get
            ' Read straight from the Fire record. analyse sets Fibre.Flag to True only when
            ' Fire.prd does not exceed Fire.prdMax, the test it uses for whether a fibre design
            ' applies.
            Fire_UF2 = Fire.UF2
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property FibreMaxSpanLoc() As Single
        Get
            FibreMaxSpanLoc = modGLB.FibreMaxSpanLoc
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property FibreMaxSpanMom() As Single
        Get
            FibreMaxSpanMom = modGLB.FibreMaxSpanMom
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property Min_mom() As Single
        Get
            Min_mom = modGLB.Min_mom
        End Get
    End Property

    ''' <summary>
    '''  Returns fire UF1 for fibre design
    ''' </summary>
    <ComVisible(True)> Public ReadOnly Property Fire_UF1() As Single
        Get
            Fire_UF1 = Fire.UF1
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property FibreForceinSteelDeck() As Single
        Get
            FibreForceinSteelDeck = modGLB.FibreForceinSteelDeck
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property FibreAppliedShear() As Single
        Get
            FibreAppliedShear = modGLB.FibreAppliedShear
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property FibreShearBondCapacity() As Single
        Get
            FibreShearBondCapacity = modGLB.FibreShearBondCapacity
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property FibreBondUnityFactor() As Single
        Get
            FibreBondUnityFactor = modGLB.FibreBondUnityFactor
        End Get
    End Property

    ''' <summary>
    ''' Deck type: 0 (Deep), 1 (Shallow) or 2 (CF100). Any other number is invalid.
    ''' </summary>
    <ComVisible(True)> Public Property typeofdeck() As Integer
        Get
            typeofdeck = ltypeofdeck
        End Get
        Set(ByVal Value As Integer)
            ' Clearing first means a valid assignment also removes an error that an earlier call
            ' left.
            ClearErrorProps()
            ' Only 0, 1 or 2 are stored. Setting 3 keeps the previous deck type and leaves the
            ' error fields set for the caller to read.
            If Value = 0 Or Value = 1 Or Value = 2 Then
                ' The staged value reaches modGLB.typeofdeck only when SetGlobalsFromProps casts
                ' it to typeofdeck_index during analyse or printCS.
                ltypeofdeck = Value
            Else
                lError_Code = &H800407E4
                lError_Message = "Valid values for typeofdeck property are: 0,1,2 (Deep, Shallow, CF100)."
                lError_Source = "Property: typeofdeck"
            End If
        End Set
    End Property

    <ComVisible(True)> Public Property conType() As Short
        Get
            conType = lconType
        End Get
        Set(ByVal Value As Short)
            ' Staged only. SetGlobalsFromProps copies it into modGLB.conType on analyse or
            ' printCS. printNS does not call SetGlobalsFromProps itself.
            lconType = Value
        End Set
    End Property


    '---- quick access to PRISAVIA option settings
    <ComVisible(True)> Public Property Fbond_Lim() As Single
        Get
            FBond_Lim = lFbond_Lim
        End Get
        Set(ByVal Value As Single)
            ' Staged in lFbond_Lim and copied to modGLB.FBond_Lim before Main runs inside
            ' SetGlobalsFromProps.
            lFbond_Lim = Value
        End Set
    End Property

    <ComVisible(True)> Public Property pdlim() As Single
        Get
            pdlim = lpdlim
        End Get
        Set(ByVal Value As Single)
            ' Staged in lpdlim and copied to modGLB.pdlim, also ahead of the Main call in
            ' SetGlobalsFromProps.
            lpdlim = Value
        End Set
    End Property

    ''' <summary>
    ''' Span type: 1 (Single), 2 (DoubleOrContinuous) or 3 (Multiple).
    ''' </summary>
    <ComVisible(True)> Public Property spanType() As Integer
        Get
            spanType = lspanType
        End Get
        Set(ByVal Value As Integer)
            ClearErrorProps()
            ' Values outside 1 to 3 keep the previous span type and set the error; 0 or 4 are
            ' rejected this way.
            If Value = 1 Or Value = 2 Or Value = 3 Then
                ' analyse reads this before copying anything. With span1 4000 and span2 3500,
                ' spanType 1 makes span2 0, spanType 3 makes span2 4000, and spanType 2 leaves
                ' 3500.
                lspanType = Value
            Else
                lError_Code = &H800407E7
                lError_Message = "Valid values for spanType property are: 1,2,3 (Single, DoubleOrContinuous, Multiple)."
                lError_Source = "Property: spanType"
            End If
        End Set
    End Property

    <ComVisible(True)> Public Property span() As Single
        Get
            ' Reads modGLB.SPAN, the analysed copy, not lspan. After span = 6000 is set, the
            ' getter returns the old value until analyse or printCS copies lspan across.
            span = modGLB.SPAN
        End Get
        Set(ByVal Value As Single)
            ' Staged in lspan. SetGlobalsFromProps writes it to modGLB.SPAN before calling Main,
            ' and the getter above reads that copy.
            lspan = Value
        End Set
    End Property

    <ComVisible(True)> Public Property span1() As Single
        Get
            span1 = lspan1
        End Get
        Set(ByVal Value As Single)
            lspan1 = Value
        End Set
    End Property

    <ComVisible(True)> Public Property span2() As Single
        Get
            span2 = lspan2
        End Get
        Set(ByVal Value As Single)
            ' analyse may overwrite this before the copy: spanType 1 sets it to 0 and spanType 3
            ' sets it to span1. A value set here survives into the analysis only with spanType 2.
            lspan2 = Value
        End Set
    End Property

    <ComVisible(True)> Public Property propWidth() As Single
        Get
            propWidth = lpropWidth
        End Get
        Set(ByVal Value As Single)
            ' Staged in lpropWidth and copied to modGLB.propWidth by SetGlobalsFromProps.
            lpropWidth = Value
        End Set
    End Property

    <ComVisible(True)> Public Property supwidth() As Single
        Get
            supwidth = lsupwidth
        End Get
        Set(ByVal Value As Single)
            ' Staged in lsupwidth and copied to modGLB.SupWidth by SetGlobalsFromProps.
            lsupwidth = Value
        End Set
    End Property

    Public Property NUMALL() As Single
        Get
            ' Holds index_all - 1 only after analyse has run. Each addParallelLoad or addPointLoad
            ' call adds two rows (dead "S", live "L"), so one call followed by analyse gives 2.
            ' getParallelLoad loops to this count, so rows added after the last analyse are not
            ' returned.
            NUMALL = modGLB.NUMALL
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NUMALL = Value
        End Set
    End Property

    Public Property NUMALR() As Single
        Get
            ' Counts perpendicular load rows. Each addPerpendicularLoad call adds a dead and a
            ' live row, so three calls followed by analyse give 6; until analyse runs, the count
            ' stays at its previous value.
            NUMALR = modGLB.NUMALR
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NUMALR = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects the program version: 0,1,2,3,4,5 or 99.
    ''' </summary>
    Public Property curVersion() As Integer
        Get
            curVersion = lcurVersion
        End Get
        Set(ByVal Value As Integer)
            ClearErrorProps()
            ' And binds tighter than Or, so this reads as (0 to 5) or 99. The values 5 and 99 are
            ' stored, while 6 and -1 are rejected and leave the earlier version in place.
            If Value >= 0 And Value <= 5 Or Value = 99 Then
                ' SetGlobalsFromProps later casts this integer to curVersion_index when it copies
                ' it into modGLB.curVersion.
                lcurVersion = Value
            Else
                lError_Code = &H800407E9
                lError_Message = "Valid values for curVersion property are: 0,1,2,3,4,5,99 (DALREBEX, BriveZa, Obtaro, DALREBEX_DeepDeckOnly, WELTATRO, ElmeTro, None)."
                lError_Source = "Property: curVersion"
            End If
        End Set
    End Property


    'READ ONLY PROPERTIES
    <ComVisible(True)> Public ReadOnly Property L() As Single
        Get
            ' Divides the analysed span (modGLB.SPAN) by the staged deck_Prop + 1. SPAN 6000 with
            ' deck_Prop 1 gives 3000; the two operands can come from different moments if span was
            ' set but not yet analysed.
            L = span / (deck_Prop + 1)
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property Va1() As Single
        Get
            ' With two or more spans, a continuous case halves CS.Va, so 12 gives 6, while
            ' deck_simplySupported keeps 12. A single span (noSpans below 2) returns CS.Va whole.
            If noSpans >= 2 Then
                If deck_simplySupported Then
                    Va1 = modGLB.CS.Va
                Else
                    ' Reads the staged ldeck_simplySupported through the property, not
                    ' AnOptions.SimplySupportedCS, so it reflects the latest assignment even
                    ' before an analysis.
                    Va1 = modGLB.CS.Va / 2
                End If
            Else
                Va1 = modGLB.CS.Va
            End If
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property Va3() As Single
        Get
            ' Only with more than one span: half of CS.VaW, so VaW 8 gives 4. A single span
            ' returns 0.
            If noSpans > 1 Then
                Va3 = modGLB.CS.VaW / 2
            Else
                Va3 = 0
            End If
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property noSpans() As Single
        Get
            ' Multiplies the staged span type by deck_Prop + 1. spanType 2 with deck_Prop 1 gives
            ' 4, and spanType 1 with deck_Prop 0 gives 1. Va1 and Va3 branch on this value.
            noSpans = (deck_Prop + 1) * spanType
        End Get
    End Property

    'read/write properties
    <ComVisible(True)> Public Property bar_a() As Single
        Get
            bar_a = lbar_a
        End Get
        Set(ByVal Value As Single)
            ' Staged in lbar_a and written to Bar.A by SetGlobalsFromProps after it calls Main, so
            ' it replaces whatever Main leaves there.
            lbar_a = Value
        End Set
    End Property

    'other outputs
    <ComVisible(True)> Public ReadOnly Property bar_Area_transv_reinf_concentr_load() As Single
        Get
            ' Read straight from modGLB.Bar as the analysis left it. There is no setter and no
            ' error handling.
            bar_Area_transv_reinf_concentr_load = modGLB.Bar.Area_transv_reinf_concentr_load
        End Get
    End Property

    <ComVisible(True)> Public Property bar_apm() As Single
        Get
            bar_apm = lbar_apm
        End Get
        Set(ByVal Value As Single)
            ' Staged in lbar_apm and copied to Bar.Apm after Main in SetGlobalsFromProps.
            lbar_apm = Value
        End Set
    End Property

    ''' <summary>
    '''This sets the reinforcement bar diameter to be used in the deck analysis.
    ''' </summary>
    <ComVisible(True)> Public Property bar_dia() As Single
        Get
            bar_dia = lbar_dia
        End Get
        Set(ByVal Value As Single)
            ' A value of 1 is a request. analyse's calculateBarDia turns on the minimum-bar search
            ' and replaces 1 with 6 before the copy into Bar.dia. Once the search flag is on it
            ' stays on, even if a later value is not 1.
            lbar_dia = Value
        End Set
    End Property

    ''' <summary>
    '''This sets the yield strength of the reinforcing bar.
    ''' </summary>
    <ComVisible(True)> Public Property bar_py() As Single
        Get
            bar_py = lbar_py
        End Get
        Set(ByVal Value As Single)
            ' Staged in lbar_py and copied to Bar.py by SetGlobalsFromProps.
            lbar_py = Value
        End Set
    End Property

    <ComVisible(True)> Public Property bar_yr() As Single
        Get
            bar_yr = lbar_yr
        End Get
        Set(ByVal Value As Single)
            ' Staged in lbar_yr and copied to Bar.yr by SetGlobalsFromProps.
            lbar_yr = Value
        End Set
    End Property

    Public Property punch_ds() As Single
        Get
            ' The punch_ properties with Friend setters expose modGLB's Punch record directly. COM
            ' callers can only read them, and internal code that writes them changes the global at
            ' once.
            punch_ds = Punch.ds
        End Get
        Friend Set(ByVal Value As Single)
            Punch.ds = Value
        End Set
    End Property

    Public Property punch_W_total() As Single
        Get
            punch_W_total = Punch.W_total
        End Get
        Friend Set(ByVal Value As Single)
            Punch.W_total = Value
        End Set
    End Property

    Public Property punch_VS() As Single
        Get
            punch_VS = Punch.VS
        End Get
        Friend Set(ByVal Value As Single)
            Punch.VS = Value
        End Set
    End Property

    Public Property punch_shearA() As Single
        Get
            punch_shearA = Punch.shearA
        End Get
        Friend Set(ByVal Value As Single)
            Punch.shearA = Value
        End Set
    End Property

    Public Property punch_failLoad() As String
        Get
            ' A string result, unlike the other punching values, read from Punch.failLoad as
            ' stored.
            punch_failLoad = Punch.failLoad
        End Get
        Friend Set(ByVal Value As String)
            Punch.failLoad = Value
        End Set
    End Property

    Public Property punch_loadType() As Integer
        Get
            punch_loadType = Punch.loadType
        End Get
        Friend Set(ByVal Value As Integer)
            Punch.loadType = Value
        End Set
    End Property

    Public Property punch_punchVMax() As Single
        Get
            punch_punchVMax = Punch.punchVMax
        End Get
        Friend Set(ByVal Value As Single)
            Punch.punchVMax = Value
        End Set
    End Property

    Public Property punch_punchVdes() As Single
        Get
            punch_punchVdes = Punch.punchVdes
        End Get
        Friend Set(ByVal Value As Single)
            Punch.punchVdes = Value
        End Set
    End Property

    'read only values
    <ComVisible(True)> Public ReadOnly Property punch_nu_Rdmax() As Single
        Get
            ' The punch_nu_ and punch_ShearA_ getters read the punching-shear block of
            ' rslt_intermediate as stored, with no flag check and without clearing the error
            ' fields.
            Punch_nu_Rdmax = rslt_intermediate.EC_NS_slab_Punch_shear.nu_Rdmax
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property punch_nu_Rdc() As Single
        Get
            Punch_nu_Rdc = rslt_intermediate.EC_NS_slab_Punch_shear.nu_Rdc
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property punch_ShearA_conc() As Single
        Get
            Punch_ShearA_conc = rslt_intermediate.EC_NS_slab_Punch_shear.ShearA_conc
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property punch_ShearA_control() As Single
        Get
            Punch_ShearA_control = rslt_intermediate.EC_NS_slab_Punch_shear.ShearA_control
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property VertShear_nu_min() As Single
        Get
            ' The VertShear_ getters read the cross-section shear block of rslt_intermediate in
            ' the same unguarded way as the punching values.
            VertShear_nu_min = rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.nu_min
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property VertShear_bw() As Single
        Get
            VertShear_bw = rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.bw
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property VertShear_C_Rdc() As Single
        Get
            VertShear_C_Rdc = rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.C_Rdc
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property VertShear_k() As Single
        Get
            VertShear_k = rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.k
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property VertShear_rho_l() As Single
        Get
            VertShear_rho_l = rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.rho_l
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property VertShear_dp() As Single
        Get
            ' Exposes the dp_mm field under the shorter name VertShear_dp.
            VertShear_dp = rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.dp_mm
        End Get
    End Property

    <ComVisible(True)> Public Property deck_ap() As Single
        Get
            deck_ap = ldeck_ap
        End Get
        Set(ByVal Value As Single)
            ' Staged in ldeck_ap. SetGlobalsFromProps copies this and the other staged deck_
            ' inputs into modGLB's Deck record after calling Main.
            ldeck_ap = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_ape() As Single
        Get
            deck_ape = ldeck_ape
        End Get
        Set(ByVal Value As Single)
            ldeck_ape = Value
        End Set
    End Property

    Public Property deck_br() As Single
        Get
            ' The deck_ properties with Friend setters, such as this one, read and write the Deck
            ' record directly with no staging, so a change is visible to the analysis at once.
            deck_br = Deck.bR
        End Get
        Friend Set(ByVal Value As Single)
            Deck.bR = Value
        End Set
    End Property

    Public Property deck_class() As Single
        Get
            deck_class = Deck.class_Renamed
        End Get
        Friend Set(ByVal Value As Single)
            Deck.class_Renamed = Value
        End Set
    End Property

    Public Property deck_clearSpan() As Single
        Get
            deck_clearSpan = Deck.clearSpan
        End Get
        Friend Set(ByVal Value As Single)
            Deck.clearSpan = Value
        End Set
    End Property

    Public Property deck_db() As Single
        Get
            deck_db = Deck.db
        End Get
        Friend Set(ByVal Value As Single)
            Deck.db = Value
        End Set
    End Property

    Public Property deck_dc() As Single
        Get
            deck_dc = Deck.dc
        End Get
        Friend Set(ByVal Value As Single)
            Deck.dc = Value
        End Set
    End Property

    Public Property deck_dd() As Single
        Get
            deck_dd = Deck.dd
        End Get
        Friend Set(ByVal Value As Single)
            Deck.dd = Value
        End Set
    End Property

    Public Property deck_ds_m() As Single
        Get
            deck_ds_m = Deck.ds_M
        End Get
        Friend Set(ByVal Value As Single)
            Deck.ds_M = Value
        End Set
    End Property

    Public Property deck_ds_V() As Single
        Get
            deck_ds_V = Deck.ds_V
        End Get
        Friend Set(ByVal Value As Single)
            Deck.ds_V = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_Em() As Single
        Get
            deck_Em = ldeck_Em
        End Get
        Set(ByVal Value As Single)
            ' Staged in ldeck_Em and copied to Deck.Em by SetGlobalsFromProps.
            ldeck_Em = Value
        End Set
    End Property

    Public Property deck_Fbar() As Single
        Get
            deck_Fbar = Deck.Fbar
        End Get
        Friend Set(ByVal Value As Single)
            Deck.Fbar = Value
        End Set
    End Property

    Public Property deck_Fcon() As Single
        Get
            deck_Fcon = Deck.Fcon
        End Get
        Friend Set(ByVal Value As Single)
            Deck.Fcon = Value
        End Set
    End Property

    Public Property deck_fdeck() As Single
        Get
            deck_fdeck = Deck.Fdeck
        End Get
        Friend Set(ByVal Value As Single)
            Deck.Fdeck = Value
        End Set
    End Property

    ''' <summary>
    '''Set the Height of the deck in mm.
    ''' </summary>
    <ComVisible(True)> Public Property deck_h() As Single
        Get
            deck_h = ldeck_h
        End Get
        Set(ByVal Value As Single)
            ' Staged in ldeck_h and copied to Deck.h by SetGlobalsFromProps.
            ldeck_h = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_Ix() As Single
        Get
            deck_Ix = ldeck_Ix
        End Get
        Set(ByVal Value As Single)
            ' Staged in ldeck_Ix and copied to Deck.Ix by SetGlobalsFromProps.
            ldeck_Ix = Value
        End Set
    End Property

    Public Property deck_Ix_dyn() As Single
        Get
            deck_Ix_dyn = Deck.Ix_dyn
        End Get
        Friend Set(ByVal Value As Single)
            Deck.Ix_dyn = Value
        End Set
    End Property

    Public Property deck_Ix_Long() As Single
        Get
            deck_Ix_Long = Deck.Ix_Long
        End Get
        Friend Set(ByVal Value As Single)
            Deck.Ix_Long = Value
        End Set
    End Property

    Public Property deck_Ix_mean() As Single
        Get
            deck_Ix_mean = Deck.Ix_mean
        End Get
        Friend Set(ByVal Value As Single)
            Deck.Ix_mean = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_Kr() As Single
        Get
            deck_Kr = ldeck_Kr
        End Get
        Set(ByVal Value As Single)
            ldeck_Kr = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_Mr() As Single
        Get
            deck_Mr = ldeck_Mr
        End Get
        Set(ByVal Value As Single)
            ldeck_Mr = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_EIhog_k() As Single
        Get
            deck_EIhog_k = ldeck_EIhog_k
        End Get
        Set(ByVal Value As Single)
            ' Staged in ldeck_EIhog_k and copied to Deck.EIhog_k; deck_EIhog_m below follows the
            ' same path into Deck.EIhog_m.
            ldeck_EIhog_k = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_EIhog_m() As Single
        Get
            deck_EIhog_m = ldeck_EIhog_m
        End Get
        Set(ByVal Value As Single)
            ldeck_EIhog_m = Value
        End Set
    End Property

    Public Property deck_leff() As Single
        Get
            deck_leff = Deck.Leff
        End Get
        Friend Set(ByVal Value As Single)
            ' This is Deck.Leff. CalcGraphics spaces its points over Slab.Leff, exposed as
            ' slab_Leff, not over this value.
            Deck.Leff = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_MrN() As Single
        Get
            deck_MrN = ldeck_MrN
        End Get
        Set(ByVal Value As Single)
            ' Staged in ldeck_MrN and copied to Deck.MrN by SetGlobalsFromProps.
            ldeck_MrN = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_MrNResidual() As Single
        Get
            deck_MrNResidual = ldeck_MrNResidual
        End Get
        Set(ByVal Value As Single)
            ' Staged in ldeck_MrNResidual and copied to Deck.MrNResidual by SetGlobalsFromProps.
            ldeck_MrNResidual = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_MrP() As Single
        Get
            deck_MrP = ldeck_MrP
        End Get
        Set(ByVal Value As Single)
            ldeck_MrP = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_Prop() As Single
        Get
            deck_Prop = ldeck_Prop
        End Get
        Set(ByVal Value As Single)
            ' L and noSpans read this staged value straight away, before any analyse, while
            ' Deck.Prop receives it only through SetGlobalsFromProps. deck_Prop 0 makes L equal
            ' span and noSpans equal spanType.
            ldeck_Prop = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_Pw() As Single
        Get
            deck_Pw = ldeck_Pw
        End Get
        Set(ByVal Value As Single)
            ldeck_Pw = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_PwEnd() As Single
        Get
            deck_PwEnd = ldeck_PwEnd
        End Get
        Set(ByVal Value As Single)
            ' Staged in ldeck_PwEnd and copied to Deck.PwEnd. cs_PwEnd writes CS.PwEnd, which is a
            ' different record.
            ldeck_PwEnd = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_volume() As Single
        Get
            deck_volume = ldeck_volume
        End Get
        Set(ByVal Value As Single)
            ' Staged in ldeck_volume and copied to Deck.deck_volume by SetGlobalsFromProps.
            ldeck_volume = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_py() As Single
        Get
            deck_py = ldeck_py
        End Get
        Set(ByVal Value As Single)
            ldeck_py = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_pyFireMax() As Single
        Get
            deck_pyFireMax = ldeck_pyFireMax
        End Get
        Set(ByVal Value As Single)
            ' Staged in ldeck_pyFireMax and copied to Deck.pyFireMax; deck_py and deck_pyR go the
            ' same way into Deck.py and Deck.pyR.
            ldeck_pyFireMax = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_pyR() As Single
        Get
            deck_pyR = ldeck_pyR
        End Get
        Set(ByVal Value As Single)
            ldeck_pyR = Value
        End Set
    End Property

    Public Property deck_rho() As Single
        Get
            deck_rho = Deck.rho
        End Get
        Friend Set(ByVal Value As Single)
            Deck.rho = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_shutter() As Boolean
        Get
            deck_shutter = ldeck_shutter
        End Get
        Set(ByVal Value As Boolean)
            ' Not a Deck field: SetGlobalsFromProps copies it to AnOptions.PermanentFormwork.
            ldeck_shutter = Value
        End Set
    End Property

    ''' <summary>
    '''Calculate the construction stage for a simply supported situation.
    ''' </summary>
    <ComVisible(True)> Public Property deck_simplySupported() As Boolean
        Get
            deck_simplySupported = ldeck_simplySupported
        End Get
        Set(ByVal Value As Boolean)
            ' Copied to AnOptions.SimplySupportedCS by SetGlobalsFromProps. Va1 reads the staged
            ' value directly to decide whether to halve CS.Va.
            ldeck_simplySupported = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_st() As Single
        Get
            deck_st = ldeck_st
        End Get
        Set(ByVal Value As Single)
            ldeck_st = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_t() As Single
        Get
            deck_t = ldeck_t
        End Get
        Set(ByVal Value As Single)
            ldeck_t = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_tauuRD() As Single
        Get
            deck_tauuRD = ldeck_tauuRD
        End Get
        Set(ByVal Value As Single)
            ' The name differs from its target: SetGlobalsFromProps copies ldeck_tauuRD into
            ' Deck.tau.
            ldeck_tauuRD = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_tn() As Single
        Get
            deck_tn = ldeck_tn
        End Get
        Set(ByVal Value As Single)
            ldeck_tn = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_wcr() As Single
        Get
            deck_wcr = ldeck_wcr
        End Get
        Set(ByVal Value As Single)
            ldeck_wcr = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_wt() As Single
        Get
            deck_wt = ldeck_wt
        End Get
        Set(ByVal Value As Single)
            ldeck_wt = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_wtr() As Single
        Get
            deck_wtr = ldeck_wtr
        End Get
        Set(ByVal Value As Single)
            ldeck_wtr = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_yp() As Single
        Get
            deck_yp = ldeck_yp
        End Get
        Set(ByVal Value As Single)
            ldeck_yp = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_PNA() As Single
        Get
            deck_PNA = ldeck_PNA
        End Get
        Set(ByVal Value As Single)
            ' Staged in ldeck_PNA and copied to Deck.PNA by SetGlobalsFromProps.
            ldeck_PNA = Value
        End Set
    End Property

    Public Property deck_z() As Single
        Get
            deck_z = Deck.z
        End Get
        Friend Set(ByVal Value As Single)
            Deck.z = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_bearingW() As Single
        Get
            deck_bearingW = ldeck_bearingW
        End Get
        Set(ByVal Value As Single)
            ldeck_bearingW = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_intRadius() As Single
        Get
            deck_intRadius = ldeck_intRadius
        End Get
        Set(ByVal Value As Single)
            ldeck_intRadius = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_MfRd() As Single
        Get
            deck_MfRd = ldeck_MfRd
        End Get
        Set(ByVal Value As Single)
            ldeck_MfRd = Value
        End Set
    End Property

    ''' <summary>
    '''MplRd get or set the Design Moment resistance.
    ''' </summary>
    <ComVisible(True)> Public Property deck_MplRd() As Single
        Get
            deck_MplRd = ldeck_MplRd
        End Get
        Set(ByVal Value As Single)
            ' Staged in ldeck_MplRd and copied to Deck.MplRd by SetGlobalsFromProps.
            ldeck_MplRd = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_FibreDataRefYield() As Single
        Get
            deck_FibreDataRefYield = ldeck_FibreDataRefYield
        End Get
        Set(ByVal Value As Single)
            ldeck_FibreDataRefYield = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_MP_lowerlimit() As Single
        Get
            deck_MP_lowerlimit = ldeck_MP_lowerlimit
        End Get
        Set(ByVal Value As Single)
            ldeck_MP_lowerlimit = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_Interaction_limit() As Single
        Get
            deck_Interaction_limit = ldeck_Interaction_limit
        End Get
        Set(ByVal Value As Single)
            ldeck_Interaction_limit = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_RP_factor() As Single
        Get
            deck_RP_factor = ldeck_RP_factor
        End Get
        Set(ByVal Value As Single)
            ldeck_RP_factor = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_xcrit() As Single
        Get
            deck_xcrit = ldeck_xcrit
        End Get
        Set(ByVal Value As Single)
            ldeck_xcrit = Value
        End Set
    End Property


    <ComVisible(True)> Public Property slab_alpha() As Single
        Get
            ' Reads modGLB.Slab.alpha, the analysed copy, so a value just set is not returned
            ' until analyse or printCS copies lslab_alpha across.
            slab_alpha = modGLB.Slab.alpha
        End Get
        Set(ByVal Value As Single)
            ' Staged in lslab_alpha. The getter above does not read this field.
            lslab_alpha = Value
        End Set
    End Property

    <ComVisible(True)> Public Property slab_class() As String
        Get
            slab_class = lslab_class
        End Get
        Set(ByVal Value As String)
            ' Staged in lslab_class and copied to Slab.class_Renamed by SetGlobalsFromProps.
            lslab_class = Value
        End Set
    End Property

    Public Property slab_clearSpan() As Single
        Get
            slab_clearSpan = Slab.clearSpan
        End Get
        Friend Set(ByVal Value As Single)
            Slab.clearSpan = Value
        End Set
    End Property

    ''' <summary>
    ''' Set the fck concrete characteristic strength, MPa.
    ''' </summary>
    <ComVisible(True)> Public Property slab_fck() As Single
        Get
            slab_fck = lslab_fck
        End Get
        Set(ByVal Value As Single)
            ' Staged in lslab_fck and copied to Slab.fck; slab_fcu below goes into Slab.fcu the
            ' same way.
            lslab_fck = Value
        End Set
    End Property

    ''' <summary>
    ''' Set the fcu concrete cube characteristic strength, MPa.
    ''' </summary>
    <ComVisible(True)> Public Property slab_fcu() As Single
        Get
            slab_fcu = lslab_fcu
        End Get
        Set(ByVal Value As Single)
            lslab_fcu = Value
        End Set
    End Property

    <ComVisible(True)> Public Property slab_h() As Single
        Get
            slab_h = lslab_h
        End Get
        Set(ByVal Value As Single)
            ' Staged in lslab_h and copied to Slab.h; slab_hs goes into Slab.hs alongside it.
            lslab_h = Value
        End Set
    End Property

    <ComVisible(True)> Public Property slab_hs() As Single
        Get
            slab_hs = lslab_hs
        End Get
        Set(ByVal Value As Single)
            lslab_hs = Value
        End Set
    End Property

    Public Property slab_Ix_mean() As Single
        Get
            slab_Ix_mean = Slab.Ix_mean
        End Get
        Friend Set(ByVal Value As Single)
            Slab.Ix_mean = Value
        End Set
    End Property

    Public Property slab_Ixu() As Single
        Get
            slab_Ixu = Slab.Ixu
        End Get
        Friend Set(ByVal Value As Single)
            Slab.Ixu = Value
        End Set
    End Property

    Public Property slab_Ixc() As Single
        Get
            slab_Ixc = Slab.Ixc
        End Get
        Friend Set(ByVal Value As Single)
            Slab.Ixc = Value
        End Set
    End Property

    Public Property slab_Leff() As Single
        Get
            slab_Leff = Slab.Leff
        End Get
        Friend Set(ByVal Value As Single)
            ' CalcGraphics spaces its output points over this length. Under EC2_2004, dx = Leff /
            ' (NumberOfPoints - 1), so Leff 3000 with 31 points gives steps of 100.
            Slab.Leff = Value
        End Set
    End Property

    ''' <summary>
    ''' The Type of reinforcement to be used: 0 (Fibre) or 1 (Mesh).
    ''' </summary>
    <ComVisible(True)> Public Property slab_reinfType() As Integer
        Get
            slab_reinfType = lslab_reinfType
        End Get
        Set(ByVal Value As Integer)
            ClearErrorProps()
            ' Only 0 or 1 are stored; any other value keeps the earlier reinforcement type and
            ' sets the error.
            If Value = 0 Or Value = 1 Then
                ' SetGlobalsFromProps casts this integer to reinforcement_type when it writes
                ' Slab.reinfType.
                lslab_reinfType = Value
            Else
                lError_Code = &H800407E7
                lError_Message = "Valid values for slab_reinfType property are: 0,1 (Fibre, Mesh)."
                lError_Source = "Property: slab_reinfType"
            End If
        End Set
    End Property

    <ComVisible(True)> Public Property slab_rhoD() As Single
        Get
            slab_rhoD = lslab_rhoD
        End Get
        Set(ByVal Value As Single)
            lslab_rhoD = Value
        End Set
    End Property

    <ComVisible(True)> Public Property slab_RhoS() As Single
        Get
            slab_RhoS = lslab_RhoS
        End Get
        Set(ByVal Value As Single)
            lslab_RhoS = Value
        End Set
    End Property

    <ComVisible(True)> Public Property slab_rhoW() As Single
        Get
            slab_rhoW = lslab_rhoW
        End Get
        Set(ByVal Value As Single)
            lslab_rhoW = Value
        End Set
    End Property

    <ComVisible(True)> Public Property slab_type() As Single
        Get
            slab_type = lslab_type
        End Get
        Set(ByVal Value As Single)
            ' Declared Single although it is a type selector. It is staged in lslab_type and
            ' copied to Slab.type.
            lslab_type = Value
        End Set
    End Property

    Public Property slab_vcd() As Single
        Get
            slab_vcd = Slab.Vcd
        End Get
        Friend Set(ByVal Value As Single)
            Slab.Vcd = Value
        End Set
    End Property

    <ComVisible(True)> Public Property slab_continuity() As Integer
        Get
            slab_continuity = Slab.continuity
        End Get
        Set(ByVal Value As Integer)
            ' Written straight into Slab.continuity with no staging. CType to an enum does not
            ' check the range, so any integer is accepted.
            Slab.continuity = CType(Value, en_SlabContinuity)
        End Set
    End Property

    <ComVisible(True)> Public Property fire_EuroMeth() As Integer
        Get
            fire_euroMeth = Fire.FireEuroMeth
        End Get
        Set(ByVal Value As Integer)
            ' Written straight into Fire.FireEuroMeth. As with slab_continuity, CType to the enum
            ' accepts any integer without validation.
            Fire.FireEuroMeth = CType(Value, en_FireEuroMeth)
        End Set
    End Property

    Public Property fire_clearSpan() As Single
        Get
            fire_clearSpan = Fire.clearSpan
        End Get
        Friend Set(ByVal Value As Single)
            Fire.clearSpan = Value
        End Set
    End Property

    Public Property fire_FIL1() As Single
        Get
            fire_FIL1 = modGLB.FIL1
        End Get
        Friend Set(ByVal Value As Single)
            Fire.FIL1 = Value
        End Set
    End Property

    Public Property fire_FIL2() As Single
        Get
            fire_FIL2 = Fire.FIL2
        End Get
        Friend Set(ByVal Value As Single)
            Fire.FIL2 = Value
        End Set
    End Property

    Public Property fire_Leff() As Single
        Get
            fire_Leff = Fire.Leff
        End Get
        Friend Set(ByVal Value As Single)
            Fire.Leff = Value
        End Set
    End Property

    Public Property fire_Ma() As Single
        Get
            fire_Ma = Fire.Ma
        End Get
        Friend Set(ByVal Value As Single)
            Fire.Ma = Value
        End Set
    End Property

    <ComVisible(True)> Public Property fire_Meth() As Single
        Get
            fire_Meth = lfire_Meth
        End Get
        Set(ByVal Value As Single)
            ' Staged in lfire_Meth and copied to Fire.Meth by SetGlobalsFromProps.
            lfire_Meth = Value
        End Set
    End Property

    Public Property fire_Mhog() As Single
        Get
            fire_Mhog = Fire.Mhog
        End Get
        Friend Set(ByVal Value As Single)
            Fire.Mhog = Value
        End Set
    End Property

    Public Property fire_MposMax() As Single
        Get
            fire_MposMax = Fire.MposMax
        End Get
        Friend Set(ByVal Value As Single)
            Fire.MposMax = Value
        End Set
    End Property

    Public Property fire_Mr() As Single
        Get
            fire_Mr = Fire.Mr
        End Get
        Friend Set(ByVal Value As Single)
            Fire.Mr = Value
        End Set
    End Property

    Public Property fire_Msag() As Single
        Get
            fire_Msag = Fire.Msag
        End Get
        Friend Set(ByVal Value As Single)
            Fire.Msag = Value
        End Set
    End Property

    <ComVisible(True)> Public Property fire_prd() As Single
        Get
            fire_prd = lfire_prd
        End Get
        Set(ByVal Value As Single)
            ' After SetGlobalsFromProps copies this into Fire.prd, analyse compares it with
            ' Fire.prdMax. For example, prd 60 with prdMax 90 sets Fibre.Flag True, and prd 120
            ' sets it False.
            lfire_prd = Value
        End Set
    End Property

    ''' <summary>
    ''' Set the maximum value for fire_prd
    ''' </summary>
    <ComVisible(True)> Public Property fire_prdmax() As Single
        Get
            fire_prdmax = lfire_prdmax
        End Get
        Set(ByVal Value As Single)
            ' The upper bound in that comparison. A value equal to fire_prd still leaves
            ' Fibre.Flag True, because the test is strictly greater-than.
            lfire_prdmax = Value
        End Set
    End Property

    <ComVisible(True)> Public Property fire_Pro() As Single
        Get
            fire_Pro = lfire_Pro
        End Get
        Set(ByVal Value As Single)
            ' Staged in lfire_Pro and copied to Fire.Pro by SetGlobalsFromProps.
            lfire_Pro = Value
        End Set
    End Property

    Public Property fire_SLW() As Single
        Get
            fire_SLW = Fire.SLW
        End Get
        Friend Set(ByVal Value As Single)
            Fire.SLW = Value
        End Set
    End Property

    Public Property fire_upLift() As Single
        Get
            fire_upLift = Fire.upLift
        End Get
        Friend Set(ByVal Value As Single)
            Fire.upLift = Value
        End Set
    End Property

    <ComVisible(True)> Public ReadOnly Property Out_fibre() As Boolean
        Get
            ' Returns modGLB.Out_fibre as it stands, with no check that an analysis ran.
            Out_fibre = modGLB.Out_fibre
        End Get
    End Property

    <ComVisible(True)> Public ReadOnly Property OutputBendingDeflectionTable() As Boolean
        Get
            OutputBendingDeflectionTable = modGLB.OutputBendingDeflectionTable
        End Get
    End Property

    <ComVisible(True)> Public Property fibre_dosage() As Integer
        Get
            fibre_dosage = lfibre_dosage
        End Get
        Set(ByVal Value As Integer)
            ' Only a changed value is written, and then it is also copied into
            ' FibreDetails.novoMesh and iNovoMesh. Assigning the current value again does not
            ' resync FibreDetails if those fields were changed elsewhere.
            If lfibre_dosage <> Value Then
                lfibre_dosage = Value
                'set some other global variables
                FibreDetails.novoMesh = Value
                FibreDetails.iNovoMesh = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set the area of reinforcement used.
    ''' </summary>
    <ComVisible(True)> Public Property mesh_A() As Single
        Get
            mesh_A = lmesh_A
        End Get
        Set(ByVal Value As Single)
            ' Staged in lmesh_A and copied to Mesh.A by SetGlobalsFromProps.
            lmesh_A = Value
        End Set
    End Property

    <ComVisible(True)> Public ReadOnly Property mesh_msgDisplay() As Boolean
        Get
            ' Read-only view of Mesh.msgDisplay, which the analysis sets and this class never
            ' writes.
            mesh_msgDisplay = modGLB.Mesh.msgDisplay
        End Get
    End Property

    <ComVisible(True)> Public Property mesh_cover() As Single
        Get
            mesh_cover = lmesh_cover
        End Get
        Set(ByVal Value As Single)
            ' Staged in lmesh_cover and copied to Mesh.cover by SetGlobalsFromProps.
            lmesh_cover = Value
        End Set
    End Property

    Public Property mesh_dia() As Single
        Get
            mesh_dia = Mesh.dia
        End Get
        Friend Set(ByVal Value As Single)
            Mesh.dia = Value
        End Set
    End Property

    ''' <summary>
    ''' Set the yield strength of the reinforcement in MPa.
    ''' </summary>
    <ComVisible(True)> Public Property mesh_py() As Single
        Get
            mesh_py = lmesh_py
        End Get
        Set(ByVal Value As Single)
            ' Staged in lmesh_py and copied to Mesh.py by SetGlobalsFromProps.
            lmesh_py = Value
        End Set
    End Property

    ''' <summary>
    ''' This selects the type of mesh to be used from the standard range.
    ''' </summary>
    <ComVisible(True)> Public Property mesh_type() As String
        Get
            mesh_type = lmesh_type
        End Get
        Set(ByVal Value As String)
            ' An empty string is a request. analyse's calculateMesh turns on the minimum-mesh
            ' search and replaces "" with "A142" before the copy into Mesh.type, and the search
            ' flag then stays on for later runs.
            lmesh_type = Value
        End Set
    End Property

    <ComVisible(True)> Public Property mesh_layer() As Integer
        Get
            mesh_layer = lmesh_layer
        End Get
        Set(ByVal Value As Integer)
            ' Staged in lmesh_layer and copied to Mesh.layer by SetGlobalsFromProps.
            lmesh_layer = Value
        End Set
    End Property

    ''' <summary>
    ''' set the stud diameter in mm.
    ''' </summary>
    <ComVisible(True)> Public Property stud_dia() As Single
        Get
            stud_dia = lstud_dia
        End Get
        Set(ByVal Value As Single)
            ' Staged in lstud_dia and copied to Stud.dia by SetGlobalsFromProps.
            lstud_dia = Value
        End Set
    End Property

    <ComVisible(True)> Public Property stud_no() As Short
        Get
            stud_no = lstud_no
        End Get
        Set(ByVal Value As Short)
            ' Declared Short. It is staged in lstud_no and copied to Stud.No.
            lstud_no = Value
        End Set
    End Property

    ''' <summary>
    '''if true for use with studs
    ''' </summary>
    <ComVisible(True)> Public Property stud_use() As Boolean
        Get
            stud_use = lstud_use
        End Get
        Set(ByVal Value As Boolean)
            ' Staged in lstud_use and copied to Stud.Use by SetGlobalsFromProps.
            lstud_use = Value
        End Set
    End Property

    Public Property stud_pa1() As Single
        Get
            ' The stud_pa properties expose the Stud record's pa values directly; COM callers can
            ' only read them.
            stud_pa1 = Stud.pa1
        End Get
        Friend Set(ByVal Value As Single)
            Stud.pa1 = Value
        End Set
    End Property

    Public Property stud_pa2() As Single
        Get
            stud_pa2 = Stud.pa2
        End Get
        Friend Set(ByVal Value As Single)
            Stud.pa2 = Value
        End Set
    End Property

    Public Property stud_pa() As Single
        Get
            stud_pa = Stud.pa
        End Get
        Friend Set(ByVal Value As Single)
            Stud.pa = Value
        End Set
    End Property

    <ComVisible(True)> Public Property lLoad_ilo() As Single
        Get
            lLoad_ilo = llLoad_ilo
        End Get
        Set(ByVal Value As Single)
            ' Staged in llLoad_ilo. SetGlobalsFromProps copies it and the other staged lLoad_
            ' values into matching fields of modGLB.lLoad.
            llLoad_ilo = Value
        End Set
    End Property

    <ComVisible(True)> Public Property lLoad_ilp() As Single
        Get
            lLoad_ilp = llLoad_ilp
        End Get
        Set(ByVal Value As Single)
            llLoad_ilp = Value
        End Set
    End Property

    <ComVisible(True)> Public Property lLoad_scs() As Single
        Get
            lLoad_scs = llLoad_scs
        End Get
        Set(ByVal Value As Single)
            llLoad_scs = Value
        End Set
    End Property

    <ComVisible(True)> Public Property lLoad_sfi() As Single
        Get
            lLoad_sfi = llLoad_sfi
        End Get
        Set(ByVal Value As Single)
            llLoad_sfi = Value
        End Set
    End Property

    <ComVisible(True)> Public Property lLoad_ilc() As Single
        Get
            lLoad_ilc = lLoad.ilc
        End Get
        Set(ByVal Value As Single)
            ' Unlike its neighbours, this writes lLoad.ilc directly with a public setter, so the
            ' change applies at once and SetGlobalsFromProps does not copy it.
            lLoad.ilc = Value
        End Set
    End Property

    Public Property lLoad_dlc() As Single
        Get
            lLoad_dlc = lLoad.dlc
        End Get
        Friend Set(ByVal Value As Single)
            ' Friend setter over lLoad.dlc; the other dl- values below follow the same direct
            ' pattern.
            lLoad.dlc = Value
        End Set
    End Property

    Public Property lLoad_dlcp() As Single
        Get
            lLoad_dlcp = lLoad.dlcp
        End Get
        Friend Set(ByVal Value As Single)
            lLoad.dlcp = Value
        End Set
    End Property

    Public Property lLoad_dlcD() As Single
        Get
            lLoad_dlcD = lLoad.dlcD
        End Get
        Friend Set(ByVal Value As Single)
            lLoad.dlcD = Value
        End Set
    End Property

    Public Property lLoad_dlcW() As Single
        Get
            lLoad_dlcW = lLoad.dlcW
        End Get
        Friend Set(ByVal Value As Single)
            lLoad.dlcW = Value
        End Set
    End Property

    Public Property lLoad_dld() As Single
        Get
            lLoad_dld = lLoad.dld
        End Get
        Friend Set(ByVal Value As Single)
            lLoad.dld = Value
        End Set
    End Property

    <ComVisible(True)> Public Property lLoad_NFL() As Single
        Get
            lLoad_NFL = llLoad_NFL
        End Get
        Set(ByVal Value As Single)
            ' Staged in llLoad_NFL and copied to lLoad.NFL by SetGlobalsFromProps.
            llLoad_NFL = Value
        End Set
    End Property

    <ComVisible(True)> Public Property lLoad_cdL() As Single
        Get
            lLoad_cdL = llLoad_cdL
        End Get
        Set(ByVal Value As Single)
            ' Staged in llLoad_cdL. This and the idL, tdL, cdLA, idLA and tdLA properties each
            ' copy into the lLoad field of the same name.
            llLoad_cdL = Value
        End Set
    End Property

    <ComVisible(True)> Public Property lLoad_idL() As Single
        Get
            lLoad_idL = llLoad_idL
        End Get
        Set(ByVal Value As Single)
            llLoad_idL = Value
        End Set
    End Property

    <ComVisible(True)> Public Property lLoad_tdL() As Single
        Get
            lLoad_tdL = llLoad_tdL
        End Get
        Set(ByVal Value As Single)
            llLoad_tdL = Value
        End Set
    End Property

    <ComVisible(True)> Public Property lLoad_cdLA() As Single
        Get
            lLoad_cdLA = llLoad_cdLA
        End Get
        Set(ByVal Value As Single)
            llLoad_cdLA = Value
        End Set
    End Property

    <ComVisible(True)> Public Property lLoad_idLA() As Single
        Get
            lLoad_idLA = llLoad_idLA
        End Get
        Set(ByVal Value As Single)
            llLoad_idLA = Value
        End Set
    End Property

    <ComVisible(True)> Public Property lLoad_tdLA() As Single
        Get
            lLoad_tdLA = llLoad_tdLA
        End Get
        Set(ByVal Value As Single)
            llLoad_tdLA = Value
        End Set
    End Property

    Public Property lLoad_ssd() As Single
        Get
            lLoad_ssd = lLoad.ssd
        End Get
        Friend Set(ByVal Value As Single)
            lLoad.ssd = Value
        End Set
    End Property

    Public Property lLoad_reinft() As Single
        Get
            lLoad_reinft = lLoad.reinft
        End Get
        Friend Set(ByVal Value As Single)
            lLoad.reinft = Value
        End Set
    End Property

    Public Property Fire_ilo() As Single
        Get
            Fire_ilo = Fire.ilo
        End Get
        Friend Set(ByVal Value As Single)
            ' Exposes Fire.ilo directly. It is separate from lLoad_ilo, which SetGlobalsFromProps
            ' copies into lLoad.ilo instead.
            Fire.ilo = Value
        End Set
    End Property

    Public Property Fire_ilp() As Single
        Get
            Fire_ilp = Fire.ilp
        End Get
        Friend Set(ByVal Value As Single)
            Fire.ilp = Value
        End Set
    End Property

    <ComVisible(True)> Public Property lLoad_cdLnP() As Single
        Get
            lLoad_cdLnP = llLoad_cdLnP
        End Get
        Set(ByVal Value As Single)
            ' Staged in llLoad_cdLnP and copied to lLoad.cdLnP; lLoad_cdLAnP below goes into
            ' lLoad.cdLAnP.
            llLoad_cdLnP = Value
        End Set
    End Property

    <ComVisible(True)> Public Property lLoad_cdLAnP() As Single
        Get
            lLoad_cdLAnP = llLoad_cdLAnP
        End Get
        Set(ByVal Value As Single)
            llLoad_cdLAnP = Value
        End Set
    End Property

    Public Property lLoad_cdLnPcrit() As Single
        Get
            lLoad_cdLnPcrit = lLoad.cdLnPcrit
        End Get
        Friend Set(ByVal Value As Single)
            ' The Crit values have Friend setters and no staged field, so they show what internal
            ' code last wrote to lLoad.
            lLoad.cdLnPcrit = Value
        End Set
    End Property

    Public Property lLoad_cdLPcrit() As Single
        Get
            lLoad_cdLPcrit = lLoad.cdLPcrit
        End Get
        Friend Set(ByVal Value As Single)
            lLoad.cdLPcrit = Value
        End Set
    End Property

    <ComVisible(True)> Public Property psf_dead() As Single
        Get
            psf_dead = lpsf_dead
        End Get
        Set(ByVal Value As Single)
            ' Staged in lpsf_dead and copied to UKpsf.dead by SetGlobalsFromProps.
            lpsf_dead = Value
        End Set
    End Property

    <ComVisible(True)> Public Property psf_FIRE() As Single
        Get
            psf_FIRE = lpsf_FIRE
        End Get
        Set(ByVal Value As Single)
            ' Staged in lpsf_FIRE and copied to UKpsf.Fire; psf_live and psf_sdead go into
            ' UKpsf.live and UKpsf.sdead.
            lpsf_FIRE = Value
        End Set
    End Property

    <ComVisible(True)> Public Property psf_live() As Single
        Get
            psf_live = lpsf_live
        End Get
        Set(ByVal Value As Single)
            lpsf_live = Value
        End Set
    End Property

    <ComVisible(True)> Public Property psf_sdead() As Single
        Get
            psf_sdead = lpsf_sdead
        End Get
        Set(ByVal Value As Single)
            lpsf_sdead = Value
        End Set
    End Property

    ''' <summary>
    ''' Partial factor for permanent actions.
    ''' </summary>
    <ComVisible(True)> Public Property Europsf_gamma_G() As Single
        Get
            Europsf_gamma_G = lEuropsf_gamma_G
        End Get
        Set(ByVal Value As Single)
            ' Staged in lEuropsf_gamma_G. SetGlobalsFromProps copies it to Europsf.gamg, a shorter
            ' name.
            lEuropsf_gamma_G = Value
        End Set
    End Property

    ''' <summary>
    ''' Partial factor for variable actions.
    ''' </summary>
    <ComVisible(True)> Public Property Europsf_gamma_Q() As Single
        Get
            Europsf_gamma_Q = lEuropsf_gamma_Q
        End Get
        Set(ByVal Value As Single)
            ' Copied to Europsf.gamq by SetGlobalsFromProps.
            lEuropsf_gamma_Q = Value
        End Set
    End Property

    <ComVisible(True)> Public Property Europsf_gamma_M0() As Single
        Get
            Europsf_gamma_M0 = lEuropsf_gamma_M0
        End Get
        Set(ByVal Value As Single)
            ' Copied to Europsf.gamm0; gamma_M1 below goes into Europsf.gamm1.
            lEuropsf_gamma_M0 = Value
        End Set
    End Property

    <ComVisible(True)> Public Property Europsf_gamma_M1() As Single
        Get
            Europsf_gamma_M1 = lEuropsf_gamma_M1
        End Get
        Set(ByVal Value As Single)
            lEuropsf_gamma_M1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Partial factor for concrete.
    ''' </summary>
    <ComVisible(True)> Public Property Europsf_gamma_C() As Single
        Get
            Europsf_gamma_C = lEuropsf_gamma_C
        End Get
        Set(ByVal Value As Single)
            ' Copied to Europsf.gamc by SetGlobalsFromProps.
            lEuropsf_gamma_C = Value
        End Set
    End Property

    ''' <summary>
    ''' Partial factor for reinforcement.
    ''' </summary>
    <ComVisible(True)> Public Property Europsf_gamma_S() As Single
        Get
            ' Copied to Europsf.gams by SetGlobalsFromProps.
            Europsf_gamma_S = lEuropsf_gamma_S
        End Get
        Set(ByVal Value As Single)
            lEuropsf_gamma_S = Value
        End Set
    End Property

    <ComVisible(True)> Public Property Europsf_gamma_VS() As Single
        Get
            Europsf_gamma_VS = lEuropsf_gamma_VS
        End Get
        Set(ByVal Value As Single)
            ' Copied to Europsf.gamma_VS, the one partial factor that keeps its full name in the
            ' target record.
            lEuropsf_gamma_VS = Value
        End Set
    End Property

    <ComVisible(True)> Public Property Europsf_xi() As Single
        Get
            Europsf_xi = lEuropsf_xi
        End Get
        Set(ByVal Value As Single)
            ' Copied to Europsf.xi. This is unrelated to the NS.xi positions that ns_xi reads.
            lEuropsf_xi = Value
        End Set
    End Property

    <ComVisible(True)> Public Property Europsf_psi0() As Single
        Get
            Europsf_psi0 = lEuropsf_psi0
        End Get
        Set(ByVal Value As Single)
            ' Staged in lEuropsf_psi0 and copied to Europsf.psi0; psi1 and psi2 follow the same
            ' path.
            lEuropsf_psi0 = Value
        End Set
    End Property

    <ComVisible(True)> Public Property Europsf_psi1() As Single
        Get
            Europsf_psi1 = lEuropsf_psi1
        End Get
        Set(ByVal Value As Single)
            lEuropsf_psi1 = Value
        End Set
    End Property

    <ComVisible(True)> Public Property Europsf_psi2() As Single
        Get
            Europsf_psi2 = lEuropsf_psi2
        End Get
        Set(ByVal Value As Single)
            lEuropsf_psi2 = Value
        End Set
    End Property

    Public Property ufs_cs() As Single
        Get
            ' The ufs_ properties expose modGLB's ufs record through Friend setters. COM callers
            ' can only read these results.
            ufs_cs = ufs.cs
        End Get
        Friend Set(ByVal Value As Single)
            ufs.cs = Value
        End Set
    End Property

    Public Property ufs_ns() As Single
        Get
            ufs_ns = ufs.ns
        End Get
        Friend Set(ByVal Value As Single)
            ufs.ns = Value
        End Set
    End Property

    Public Property ufs_def() As Single
        Get
            ufs_def = ufs.def
        End Get
        Friend Set(ByVal Value As Single)
            ufs.def = Value
        End Set
    End Property

    Public Property ufs_Fire() As Single
        Get
            ufs_Fire = ufs.Fire
        End Get
        Friend Set(ByVal Value As Single)
            ufs.Fire = Value
        End Set
    End Property

    Public Property ufs_MAX() As Single
        Get
            ufs_MAX = ufs.MAX
        End Get
        Friend Set(ByVal Value As Single)
            ufs.MAX = Value
        End Set
    End Property

    Public Property ufs_aa() As Single
        Get
            ufs_aa = ufs.aa
        End Get
        Friend Set(ByVal Value As Single)
            ufs.aa = Value
        End Set
    End Property

    Public Property ufs_ccEnd() As Single
        Get
            ufs_ccEnd = ufs.ccEnd
        End Get
        Friend Set(ByVal Value As Single)
            ufs.ccEnd = Value
        End Set
    End Property

    Public Property ufs_aaP() As Single
        Get
            ufs_aaP = ufs.aaP
        End Get
        Friend Set(ByVal Value As Single)
            ufs.aaP = Value
        End Set
    End Property

    Public Property ufs_aaN() As Single
        Get
            ufs_aaN = ufs.aaN
        End Get
        Friend Set(ByVal Value As Single)
            ufs.aaN = Value
        End Set
    End Property

    Public Property ufs_aaNResidual() As Single
        Get
            ufs_aaNResidual = ufs.aaNResidual
        End Get
        Friend Set(ByVal Value As Single)
            ufs.aaNResidual = Value
        End Set
    End Property

    Public Property ufs_bb() As Single
        Get
            ufs_bb = ufs.bb
        End Get
        Friend Set(ByVal Value As Single)
            ufs.bb = Value
        End Set
    End Property

    Public Property ufs_cc() As Single
        Get
            ufs_cc = ufs.cc
        End Get
        Friend Set(ByVal Value As Single)
            ufs.cc = Value
        End Set
    End Property

    Public Property ufs_dd() As Single
        Get
            ufs_dd = ufs.dd
        End Get
        Friend Set(ByVal Value As Single)
            ufs.dd = Value
        End Set
    End Property

    Public Property ufs_dd1() As Single
        Get
            ufs_dd1 = ufs.dd1
        End Get
        Friend Set(ByVal Value As Single)
            ufs.dd1 = Value
        End Set
    End Property

    Public Property ufs_dd2() As Single
        Get
            ufs_dd2 = ufs.dd2
        End Get
        Friend Set(ByVal Value As Single)
            ufs.dd2 = Value
        End Set
    End Property

    Public Property ufs_ee() As Single
        Get
            ufs_ee = ufs.ee
        End Get
        Friend Set(ByVal Value As Single)
            ufs.ee = Value
        End Set
    End Property

    Public Property ufs_ee1() As Single
        Get
            ufs_ee1 = ufs.ee1
        End Get
        Friend Set(ByVal Value As Single)
            ufs.ee1 = Value
        End Set
    End Property

    Public Property ufs_ee2() As Single
        Get
            ufs_ee2 = ufs.ee2
        End Get
        Friend Set(ByVal Value As Single)
            ufs.ee2 = Value
        End Set
    End Property

    Public Property ufs_ff() As Single
        Get
            ufs_ff = ufs.ff
        End Get
        Friend Set(ByVal Value As Single)
            ufs.ff = Value
        End Set
    End Property

    Public Property ufs_gg() As Single
        Get
            ufs_gg = ufs.gg
        End Get
        Friend Set(ByVal Value As Single)
            ufs.gg = Value
        End Set
    End Property

    Public Property ufs_hh() As Single
        Get
            ufs_hh = ufs.hh
        End Get
        Friend Set(ByVal Value As Single)
            ufs.hh = Value
        End Set
    End Property

    Public Property ufs_ii() As Single
        Get
            ufs_ii = ufs.ii
        End Get
        Friend Set(ByVal Value As Single)
            ufs.ii = Value
        End Set
    End Property

    Public Property ufs_i2() As Single
        Get
            ufs_i2 = ufs.i2
        End Get
        Friend Set(ByVal Value As Single)
            ufs.i2 = Value
        End Set
    End Property

    Public Property ufs_i21() As Single
        Get
            ufs_i21 = ufs.i21
        End Get
        Friend Set(ByVal Value As Single)
            ufs.i21 = Value
        End Set
    End Property

    Public Property ufs_i22() As Single
        Get
            ufs_i22 = ufs.i22
        End Get
        Friend Set(ByVal Value As Single)
            ufs.i22 = Value
        End Set
    End Property

    Public Property ufs_jj() As Single
        Get
            ufs_jj = ufs.jj
        End Get
        Friend Set(ByVal Value As Single)
            ufs.jj = Value
        End Set
    End Property

    Public Property ufs_kk() As Single
        Get
            ufs_kk = ufs.kk
        End Get
        Friend Set(ByVal Value As Single)
            ufs.kk = Value
        End Set
    End Property

    Public Property ufs_ll() As Single
        Get
            ufs_ll = ufs.ll
        End Get
        Friend Set(ByVal Value As Single)
            ufs.ll = Value
        End Set
    End Property

    Public Property ufs_mm() As Single
        Get
            ufs_mm = ufs.mm
        End Get
        Friend Set(ByVal Value As Single)
            ufs.mm = Value
        End Set
    End Property

    Public Property ufs_nn() As Single
        Get
            ufs_nn = ufs.nn
        End Get
        Friend Set(ByVal Value As Single)
            ufs.nn = Value
        End Set
    End Property

    Public Property ufs_oo() As Single
        Get
            ufs_oo = ufs.oo
        End Get
        Friend Set(ByVal Value As Single)
            ufs.oo = Value
        End Set
    End Property

    Public Property ufs_pp() As Single
        Get
            ufs_pp = ufs.pp
        End Get
        Friend Set(ByVal Value As Single)
            ufs.pp = Value
        End Set
    End Property

    Public Property ufs_R_Case1() As Single
        Get
            ufs_R_Case1 = ufs.R_Case1
        End Get
        Friend Set(ByVal Value As Single)
            ufs.R_Case1 = Value
        End Set
    End Property

    Public Property ufs_R_Case2() As Single
        Get
            ufs_R_Case2 = ufs.R_Case2
        End Get
        Friend Set(ByVal Value As Single)
            ufs.R_Case2 = Value
        End Set
    End Property

    Public Property ns_udlT() As Single
        Get
            ' The ns_ properties with Friend setters read the NS record directly, so their values
            ' change whenever an analysis writes NS.
            ns_udlT = NS.udlT
        End Get
        Friend Set(ByVal Value As Single)
            NS.udlT = Value
        End Set
    End Property

    Public Property ns_MrP() As Single
        Get
            ns_MrP = NS.MrP
        End Get
        Friend Set(ByVal Value As Single)
            NS.MrP = Value
        End Set
    End Property

    Public Property ns_Vr() As Single
        Get
            ns_Vr = NS.Vr
        End Get
        Friend Set(ByVal Value As Single)
            NS.Vr = Value
        End Set
    End Property

    Public Property ns_VS() As Single
        Get
            ns_VS = NS.VS
        End Get
        Friend Set(ByVal Value As Single)
            NS.VS = Value
        End Set
    End Property

    ''' <summary>
    ''' In the unloaded OriginalPRISAVIA graphics case, CalcGraphics scales the deflected shape by
    ''' NS.defpr + NS.def + NS.defA. This value is one of those three terms.
    ''' </summary>
    Public Property ns_def() As Single
        Get
            ns_def = NS.def
        End Get
        Friend Set(ByVal Value As Single)
            NS.def = Value
        End Set
    End Property

    Public Property ns_defA() As Single
        Get
            ns_defA = NS.defA
        End Get
        Friend Set(ByVal Value As Single)
            NS.defA = Value
        End Set
    End Property

    Public Property ns_defD() As Single
        Get
            ns_defD = NS.defD
        End Get
        Friend Set(ByVal Value As Single)
            NS.defD = Value
        End Set
    End Property

    Public Property ns_V_deck() As Single
        Get
            ns_V_deck = NS.V_deck
        End Get
        Friend Set(ByVal Value As Single)
            NS.V_deck = Value
        End Set
    End Property

    Public Property ns_V_bar() As Single
        Get
            ns_V_bar = NS.V_bar
        End Get
        Friend Set(ByVal Value As Single)
            NS.V_bar = Value
        End Set
    End Property

    Public Property ns_M_bar() As Single
        Get
            ns_M_bar = NS.M_bar
        End Get
        Friend Set(ByVal Value As Single)
            NS.M_bar = Value
        End Set
    End Property

    Public Property ns_V_stud() As Single
        Get
            ns_V_stud = NS.V_stud
        End Get
        Friend Set(ByVal Value As Single)
            NS.V_stud = Value
        End Set
    End Property

    Public Property ns_vc() As Single
        Get
            ns_vc = NS.vc
        End Get
        Friend Set(ByVal Value As Single)
            NS.vc = Value
        End Set
    End Property

    Public Property ns_v() As Single
        Get
            ns_v = NS.v
        End Get
        Friend Set(ByVal Value As Single)
            NS.v = Value
        End Set
    End Property

    Public Property ns_VRc() As Single
        Get
            ns_VRc = NS.VRc
        End Get
        Friend Set(ByVal Value As Single)
            NS.VRc = Value
        End Set
    End Property

    Public Property ns_VRp() As Single
        Get
            ns_VRp = NS.VRp
        End Get
        Friend Set(ByVal Value As Single)
            NS.VRp = Value
        End Set
    End Property

    Public Property ns_tauRD() As Single
        Get
            ns_tauRD = NS.tauRD
        End Get
        Friend Set(ByVal Value As Single)
            NS.tauRD = Value
        End Set
    End Property

    Public Property ns_kv() As Single
        Get
            ns_kv = NS.kv
        End Get
        Friend Set(ByVal Value As Single)
            NS.kv = Value
        End Set
    End Property

    Public Property ns_eta() As Single
        Get
            ns_eta = NS.eta
        End Get
        Friend Set(ByVal Value As Single)
            NS.eta = Value
        End Set
    End Property

    Public Property ns_defP() As Single
        Get
            ns_defP = NS.defP
        End Get
        Friend Set(ByVal Value As Single)
            NS.defP = Value
        End Set
    End Property

    Public Property ns_defpr() As Single
        Get
            ' CalcGraphics multiplies the unit deflected shape by NS.defpr and adds the result to
            ' defii + defAi at each point, so this value sets the size of that extra term.
            ns_defpr = NS.defpr
        End Get
        Friend Set(ByVal Value As Single)
            NS.defpr = Value
        End Set
    End Property

    Public Property ns_Vpr() As Single
        Get
            ns_Vpr = NS.Vpr
        End Get
        Friend Set(ByVal Value As Single)
            NS.Vpr = Value
        End Set
    End Property

    Public Property ns_Man() As Single
        Get
            ns_Man = NS.Man
        End Get
        Friend Set(ByVal Value As Single)
            NS.Man = Value
        End Set
    End Property

    Public Property ns_Map() As Single
        Get
            ' Under EC2_2004, CalcGraphics compares this with NS.Map2_EC. When they are equal it
            ' draws moments and MplRd from the second ULS case, otherwise from the first.
            ns_Map = NS.Map
        End Get
        Friend Set(ByVal Value As Single)
            NS.Map = Value
        End Set
    End Property

    Public Property ns_Va() As Single
        Get
            ' With no loads, OriginalPRISAVIA graphics use tM = Va/L·a² − Va·a and tV = (1 −
            ' 2a/L)·Va. For Va 10 and L 4, a = 2 gives moment −10 and shear 0.
            ns_Va = NS.Va
        End Get
        Friend Set(ByVal Value As Single)
            NS.Va = Value
        End Set
    End Property

    Public Property ns_Vas() As Single
        Get
            ns_Vas = NS.Vas
        End Get
        Friend Set(ByVal Value As Single)
            NS.Vas = Value
        End Set
    End Property

    Public Property ns_Av() As Single
        Get
            ns_Av = NS.Av
        End Get
        Friend Set(ByVal Value As Single)
            NS.Av = Value
        End Set
    End Property

    Public Property ns_Lv() As Single
        Get
            ns_Lv = NS.Lv
        End Get
        Friend Set(ByVal Value As Single)
            NS.Lv = Value
        End Set
    End Property

    Public Property ns_MposMax() As Single
        Get
            ns_MposMax = NS.MposMax
        End Get
        Friend Set(ByVal Value As Single)
            NS.MposMax = Value
        End Set
    End Property

    Public Property ns_DiposMax() As Single
        Get
            ns_DiposMax = NS.DiposMax
        End Get
        Friend Set(ByVal Value As Single)
            NS.DiposMax = Value
        End Set
    End Property

    Public Property ns_DAposMax() As Single
        Get
            ns_DAposMax = NS.DAposMax
        End Get
        Friend Set(ByVal Value As Single)
            NS.DAposMax = Value
        End Set
    End Property

    Public Property ns_DDposMax() As Single
        Get
            ns_DDposMax = NS.DDposMax
        End Get
        Friend Set(ByVal Value As Single)
            NS.DDposMax = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the stud shear force to resist the longitudinal shear in composite slabs in kN.
    ''' </summary>
    <ComVisible(True)> Public ReadOnly Property NS_P_pbRd() As Single
        Get
            ' Read from the longitudinal shear block of rslt_intermediate, with no guard and
            ' without clearing errors.
            NS_P_pbRd = rslt_intermediate.EC_NS_slab_Longitudinal_shear.P_pbRd
        End Get
    End Property

    Public Property cs_udlT() As Single
        Get
            cs_udlT = CS.udlT
        End Get
        Friend Set(ByVal Value As Single)
            CS.udlT = Value
        End Set
    End Property

    Public Property cs_MrN() As Single
        Get
            cs_MrN = CS.MrN
        End Get
        Friend Set(ByVal Value As Single)
            CS.MrN = Value
        End Set
    End Property

    Public Property cs_MrP() As Single
        Get
            cs_MrP = CS.MrP
        End Get
        Friend Set(ByVal Value As Single)
            CS.MrP = Value
        End Set
    End Property

    Public Property cs_Vr() As Single
        Get
            cs_Vr = CS.Vr
        End Get
        Friend Set(ByVal Value As Single)
            CS.Vr = Value
        End Set
    End Property

    Public Property cs_Vrv() As Single
        Get
            cs_Vrv = CS.Vrv
        End Get
        Friend Set(ByVal Value As Single)
            CS.Vrv = Value
        End Set
    End Property

    Public Property cs_Vrb() As Single
        Get
            cs_Vrb = CS.Vrb
        End Get
        Friend Set(ByVal Value As Single)
            CS.Vrb = Value
        End Set
    End Property

    <ComVisible(True)> Public Property cs_VS() As Single
        Get
            ' Returns the staged lCS_VS, not CS.VS, so it echoes the last assignment rather than
            ' what the analysis used.
            cs_VS = lCS_VS
        End Get
        Set(ByVal Value As Single)
            ' SetGlobalsFromProps copies this into CS.VS during analyse or printCS.
            lCS_VS = Value
        End Set
    End Property

    Public Property cs_Pw() As Single
        Get
            cs_Pw = CS.Pw
        End Get
        Friend Set(ByVal Value As Single)
            CS.Pw = Value
        End Set
    End Property

    <ComVisible(True)> Public Property cs_PwEnd() As Single
        Get
            cs_PwEnd = CS.PwEnd
        End Get
        Set(ByVal Value As Single)
            ' The public setter writes CS.PwEnd directly. It is not staged, and
            ' SetGlobalsFromProps does not copy it.
            CS.PwEnd = Value
        End Set
    End Property

    Public Property cs_pdist() As Short
        Get
            cs_pdist = CS.pdist
        End Get
        Friend Set(ByVal Value As Short)
            CS.pdist = Value
        End Set
    End Property

    Public Property cs_def() As Single
        Get
            cs_def = CS.def
        End Get
        Friend Set(ByVal Value As Single)
            CS.def = Value
        End Set
    End Property

    Public Property cs_def1() As Single
        Get
            cs_def1 = CS.def1
        End Get
        Friend Set(ByVal Value As Single)
            CS.def1 = Value
        End Set
    End Property

    <ComVisible(True)> Public ReadOnly Property lload_dlcSuperPonding() As Single
        Get
            ' Read-only view of lLoad.dlc_SuperPonding as the analysis left it.
            lLoad_dlcSuperPonding = modGLB.lLoad.dlc_SuperPonding
        End Get
    End Property

    Public Property cs_defP() As Single
        Get
            cs_defP = CS.defP
        End Get
        Friend Set(ByVal Value As Single)
            CS.defP = Value
        End Set
    End Property

    Public Property cs_Vpr() As Single
        Get
            cs_Vpr = CS.Vpr
        End Get
        Friend Set(ByVal Value As Single)
            CS.Vpr = Value
        End Set
    End Property

    Public Property cs_pv() As Single
        Get
            cs_pv = CS.pv_Renamed
        End Get
        Friend Set(ByVal Value As Single)
            CS.pv_Renamed = Value
        End Set
    End Property

    Public Property cs_pb() As Single
        Get
            cs_pb = CS.pb
        End Get
        Friend Set(ByVal Value As Single)
            CS.pb = Value
        End Set
    End Property

    Public Property cs_Man() As Single
        Get
            cs_Man = CS.Man
        End Get
        Friend Set(ByVal Value As Single)
            CS.Man = Value
        End Set
    End Property

    Public Property cs_ManPlastic() As Single
        Get
            cs_ManPlastic = CS.ManPlastic
        End Get
        Friend Set(ByVal Value As Single)
            CS.ManPlastic = Value
        End Set
    End Property

    Public Property cs_MapPlastic() As Single
        Get
            cs_MapPlastic = CS.MapPlastic
        End Get
        Friend Set(ByVal Value As Single)
            CS.MapPlastic = Value
        End Set
    End Property

    Public Property cs_RaMaxEndReac() As Single
        Get
            cs_RaMaxEndReac = CS.RaMaxEndReac
        End Get
        Friend Set(ByVal Value As Single)
            CS.RaMaxEndReac = Value
        End Set
    End Property

    <ComVisible(True)> Public Property cs_RaMaxEndReacplastic() As Single Implements lorvara_EC_CommonLib.lorvaraEurocodeTypes.IGDAClass.cs_RaMaxEndReacplastic
        Get
            ' Implements the IGDAClass member. Its public setter writes CS.RaMaxEndReacPlastic
            ' directly, unlike the Friend-set cs_ results around it.
            cs_RaMaxEndReacplastic = CS.RaMaxEndReacPlastic
        End Get
        Set(ByVal value As Single)
            CS.RaMaxEndReacPlastic = value
        End Set
    End Property

    ''' <summary>
    ''' Used to test if a hinge condition occurs at the ends
    ''' </summary>
    Public Property cs_plastic_hinge_at_support() As Boolean
        Get
            ' SetGlobalsFromProps copies this property into CS.plastic_hinge_at_support, the same
            ' field it reads. The value is therefore whatever was last written through the Friend
            ' setter or by the analysis.
            cs_plastic_hinge_at_support = modGLB.CS.plastic_hinge_at_support
        End Get
        Friend Set(ByVal value As Boolean)
            modGLB.CS.plastic_hinge_at_support = value
        End Set
    End Property

    Public Property cs_MrN_Case1() As Single
        Get
            cs_MrN_Case1 = CS.MrN_Case1
        End Get
        Friend Set(ByVal Value As Single)
            CS.MrN_Case1 = Value
        End Set
    End Property

    Public Property cs_MrN_Case2() As Single
        Get
            cs_MrN_Case2 = CS.MrN_Case2
        End Get
        Friend Set(ByVal Value As Single)
            CS.MrN_Case2 = Value
        End Set
    End Property

    Public Property cs_Map() As Single
        Get
            cs_Map = CS.Map
        End Get
        Friend Set(ByVal Value As Single)
            CS.Map = Value
        End Set
    End Property

    Public Property cs_MaPn() As Single
        Get
            cs_MaPn = CS.MaPn
        End Get
        Friend Set(ByVal Value As Single)
            CS.MaPn = Value
        End Set
    End Property

    Public Property cs_Va() As Single
        Get
            cs_Va = CS.Va
        End Get
        Friend Set(ByVal Value As Single)
            CS.Va = Value
        End Set
    End Property

    Public Property cs_RLM() As Single
        Get
            cs_RLM = CS.RLM
        End Get
        Friend Set(ByVal Value As Single)
            CS.RLM = Value
        End Set
    End Property

    Public Property cs_RLP() As Single
        Get
            cs_RLP = CS.RLP
        End Get
        Friend Set(ByVal Value As Single)
            CS.RLP = Value
        End Set
    End Property

    Public Property cs_VaM() As Single
        Get
            cs_VaM = CS.VaM
        End Get
        Friend Set(ByVal Value As Single)
            CS.VaM = Value
        End Set
    End Property

    Public Property cs_xmP() As Single
        Get
            cs_xmP = CS.xmP
        End Get
        Friend Set(ByVal Value As Single)
            CS.xmP = Value
        End Set
    End Property

    Public Property cs_RcUP() As Single
        Get
            cs_RcUP = CS.RcUP
        End Get
        Friend Set(ByVal Value As Single)
            CS.RcUP = Value
        End Set
    End Property

    Public Property cs_ManW() As Single
        Get
            cs_ManW = CS.ManW
        End Get
        Friend Set(ByVal Value As Single)
            CS.ManW = Value
        End Set
    End Property

    Public Property cs_VaW() As Single
        Get
            cs_VaW = CS.VaW
        End Get
        Friend Set(ByVal Value As Single)
            CS.VaW = Value
        End Set
    End Property

    Public Property CS_VaMW() As Single
        Get
            CS_VaMW = CS.VaMW
        End Get
        Friend Set(ByVal Value As Single)
            CS.VaMW = Value
        End Set
    End Property

    Public Property cs_VaWMaxReac() As Single
        Get
            cs_VaWMaxReac = CS.VaWMaxReac
        End Get
        Friend Set(ByVal Value As Single)
            CS.VaWMaxReac = Value
        End Set
    End Property

    Public Property cs_ManWMaxReac() As Single
        Get
            cs_ManWMaxReac = CS.ManWMaxReac
        End Get
        Friend Set(ByVal Value As Single)
            CS.ManWMaxReac = Value
        End Set
    End Property

    Public Property cs_VaMWMaxReac() As Single
        Get
            cs_VaMWMaxReac = CS.VaMWMaxReac
        End Get
        Friend Set(ByVal Value As Single)
            CS.VaMWMaxReac = Value
        End Set
    End Property

    Public Property cs_VaMMaxOverallShear() As Single
        Get
            cs_VaMMaxOverallShear = CS.VaMMaxOverallShear
        End Get
        Friend Set(ByVal Value As Single)
            CS.VaMMaxOverallShear = Value
        End Set
    End Property

    Public Property cs_VAMWMaxIntermShear() As Single
        Get
            cs_VAMWMaxIntermShear = CS.VAMWMaxIntermShear
        End Get
        Friend Set(ByVal Value As Single)
            CS.VAMWMaxIntermShear = Value
        End Set
    End Property

    Public Property cs_ManWMaxIntermShear() As Single
        Get
            cs_ManWMaxIntermShear = CS.ManWMaxIntermShear
        End Get
        Friend Set(ByVal Value As Single)
            CS.ManWMaxIntermShear = Value
        End Set
    End Property

    Public Property cs_ManSLS() As Single
        Get
            cs_ManSLS = CS.ManSLS
        End Get
        Friend Set(ByVal Value As Single)
            CS.ManSLS = Value
        End Set
    End Property

    Public Property cs_VaSLSMaxHog() As Single
        Get
            cs_VaSLSMaxHog = CS.VaSLSMaxHog
        End Get
        Friend Set(ByVal Value As Single)
            CS.VaSLSMaxHog = Value
        End Set
    End Property

    Public Property cs_VaSLS() As Single
        Get
            cs_VaSLS = CS.VaSLS
        End Get
        Friend Set(ByVal Value As Single)
            CS.VaSLS = Value
        End Set
    End Property

    Public Property cs_ManSLSMaxReact() As Single
        Get
            cs_ManSLSMaxReact = CS.ManSLSMaxReact
        End Get
        Friend Set(ByVal Value As Single)
            CS.ManSLSMaxReact = Value
        End Set
    End Property

    ''' <summary>
    '''Sets the maximum SLS Sagging Stress
    ''' </summary>
    <ComVisible(True)> Public Property cs_sigma_sag_sls() As Single Implements lorvara_EC_CommonLib.lorvaraEurocodeTypes.IGDAClass.cs_sigma_sag_sls
        Get
            ' Also an IGDAClass member with a public setter writing CS.sigma_sag_sls directly.
            ' cs_sigma_hog_sls below does the same for the hogging value.
            cs_sigma_sag_sls = CS.sigma_sag_sls
        End Get
        Set(ByVal Value As Single)
            CS.sigma_sag_sls = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the maximum SLS Hogging Stress
    ''' </summary>
    <ComVisible(True)> Public Property cs_sigma_hog_sls() As Single Implements lorvara_EC_CommonLib.lorvaraEurocodeTypes.IGDAClass.cs_sigma_hog_sls
        Get
            cs_sigma_hog_sls = CS.sigma_hog_sls
        End Get
        Set(ByVal Value As Single)
            CS.sigma_hog_sls = Value
        End Set
    End Property

    Public Property ufs_sls_sigma_hog() As Single
        Get
            ufs_sls_sigma_hog = ufs.sls_sigma_hog
        End Get
        Friend Set(ByVal Value As Single)
            ufs.sls_sigma_hog = Value
        End Set
    End Property

    Public Property ufs_sls_sigma_sag() As Single
        Get
            ufs_sls_sigma_sag = ufs.sls_sigma_sag
        End Get
        Friend Set(ByVal Value As Single)
            ufs.sls_sigma_sag = Value
        End Set
    End Property

    ''' <summary>
    '''Gets the mesh limit cover dimension
    ''' </summary>
    Public Property mesh_limitCover() As Single
        Get
            ' Exposes Mesh.limitCover; COM callers can only read it.
            mesh_limitCover = Mesh.limitCover
        End Get
        Friend Set(ByVal Value As Single)
            Mesh.limitCover = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the value of the mesh calculated by PRISAVIA during an optimisation.
    ''' </summary>
    Public Property mesh_CalculatedMesh() As String
        Get
            mesh_CalculatedMesh = Mesh.CalculatedMesh
        End Get
        Friend Set(ByVal Value As String)
            Mesh.CalculatedMesh = Value
        End Set
    End Property

    ''' <summary>
    '''Gets the value of the bar calculated by PRISAVIA during an optimisation.
    ''' </summary>
    Public Property bar_CalculatedBar() As String
        Get
            bar_CalculatedBar = Bar.CalculatedBar
        End Get
        Friend Set(ByVal Value As String)
            Bar.CalculatedBar = Value
        End Set
    End Property

    ''' <summary>
    '''Sets a flag to run the method that modifies the MRCurve
    ''' </summary>
    <ComVisible(True)> Public Property Run_ModifyMRCurve() As Boolean
        Get
            ' Staged in lRun_ModifyMRCurve and copied to the global Call_Modify_MRCurve by
            ' SetGlobalsFromProps.
            Run_ModifyMRCurve = lRun_ModifyMRCurve
        End Get
        Set(ByVal Value As Boolean)
            lRun_ModifyMRCurve = Value
        End Set
    End Property

    <ComVisible(True)> Public Property Vdove() As Single
        Get
            ' Staged in lVdove and copied to modGLB.Vdove, alongside the deck values, after Main
            ' runs.
            Vdove = lVdove
        End Get
        Set(ByVal Value As Single)
            lVdove = Value
        End Set
    End Property

    <ComVisible(True)> Public Property iem_flag() As Boolean
        Get
            ' Staged in liem_flag and copied to AnOptions.IEMflag by SetGlobalsFromProps.
            iem_flag = liem_flag
        End Get
        Set(ByVal Value As Boolean)
            liem_flag = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_Ixh() As Single
        Get
            ' Staged in ldeck_Ixh and copied to Deck.Ixh; deck_WCC below goes into Deck.WCC.
            deck_Ixh = ldeck_Ixh
        End Get
        Set(ByVal Value As Single)
            ldeck_Ixh = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_WCC() As Single
        Get
            deck_WCC = ldeck_WCC
        End Get
        Set(ByVal Value As Single)
            ldeck_WCC = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects the design code (design_code enumeration value).
    ''' </summary>
    <ComVisible(True)> Public Property curProject_icode() As Integer
        Get
            ' SetGlobalsFromProps casts this to design_code and stores it in curProject.icode.
            ' CalcGraphics and the indexed graphics properties switch on curProject.icode, so a
            ' change here affects them only after the next analyse or printCS.
            curProject_iCode = lcurProject_icode
        End Get
        Set(ByVal Value As Integer)
            lcurProject_icode = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects the locale and national annex: 0 (other), 1 (UK), 2 (New Zealand), 3 (rest of the world), 4 (Ireland), 5 (Netherlands).
    ''' </summary>
    <ComVisible(True)> Public Property iLocale() As Integer
        Get
            ' analyse maps 0 to 5 onto curProject.iLocale and a national annex: 4 selects the
            ' Irish annex, 5 the Dutch one, and the rest the UK one. Any other value matches no
            ' case and leaves curProject unchanged.
            iLocale = lLocale
        End Get
        Set(ByVal Value As Integer)
            lLocale = Value
        End Set
    End Property

    <ComVisible(True)> Public Property out_Max_Stat() As Single
        Get
            ' A plain read/write field, not among those SetGlobalsFromProps copies into the
            ' analysis globals; the other out_ properties behave the same way.
            out_Max_Stat = lout_Max_Stat
        End Get
        Set(ByVal Value As Single)
            lout_Max_Stat = Value
        End Set
    End Property

    <ComVisible(True)> Public Property out_Fire_Span1() As Single
        Get
            out_Fire_Span1 = lout_Fire_Span1
        End Get
        Set(ByVal Value As Single)
            lout_Fire_Span1 = Value
        End Set
    End Property

    <ComVisible(True)> Public Property out_Fire_Span2() As Single
        Get
            out_Fire_Span2 = lout_Fire_Span2
        End Get
        Set(ByVal Value As Single)
            lout_Fire_Span2 = Value
        End Set
    End Property

    <ComVisible(True)> Public Property out_Fire_Force() As Single
        Get
            out_Fire_Force = lout_Fire_Force
        End Get
        Set(ByVal Value As Single)
            lout_Fire_Force = Value
        End Set
    End Property

    <ComVisible(True)> Public Property out_Fire_FBond() As Single
        Get
            out_Fire_FBond = lout_Fire_FBond
        End Get
        Set(ByVal Value As Single)
            lout_Fire_FBond = Value
        End Set
    End Property

    <ComVisible(True)> Public Property out_Fire_UF_bond() As Single
        Get
            out_Fire_UF_bond = lout_Fire_UF_bond
        End Get
        Set(ByVal Value As Single)
            lout_Fire_UF_bond = Value
        End Set
    End Property

    <ComVisible(True)> Public Property out_Fire_Adj_mom() As Single
        Get
            out_Fire_Adj_mom = lout_Fire_Adj_mom
        End Get
        Set(ByVal Value As Single)
            lout_Fire_Adj_mom = Value
        End Set
    End Property

    <ComVisible(True)> Public ReadOnly Property out_Fire_total_UDL() As Single
        Get
            ' Unlike the other out_Fire_ properties, this reads modGLB.Fire.total_UDL and cannot
            ' be set.
            out_Fire_total_UDL = modGLB.Fire.total_UDL
        End Get
    End Property

    <ComVisible(True)> Public Property out_Slabdata_Frequency() As Single
        Get
            out_Slabdata_Frequency = lout_Slabdata_Frequency
        End Get
        Set(ByVal Value As Single)
            lout_Slabdata_Frequency = Value
        End Set
    End Property

    <ComVisible(True)> Public Property out_Bond_Stat() As Single
        Get
            out_Bond_Stat = lout_Bond_Stat
        End Get
        Set(ByVal Value As Single)
            lout_Bond_Stat = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the maximum SLS Sagging Stress
    ''' </summary>
    <ComVisible(True)> Public Property out_sigma_sag_sls() As Single
        Get
            out_sigma_sag_sls = lout_sigma_sag_sls
        End Get
        Set(ByVal Value As Single)
            lout_sigma_sag_sls = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the maximum SLS Hogging Stress
    ''' </summary>
    <ComVisible(True)> Public Property out_sigma_hog_sls() As Single
        Get
            out_sigma_hog_sls = lout_sigma_hog_sls
        End Get
        Set(ByVal Value As Single)
            lout_sigma_hog_sls = Value
        End Set
    End Property

    <ComVisible(True)> Public Property out_str() As String
        Get
            ' Reads and writes the field strix directly, with no staging or checks.
            out_str = strix
        End Get
        Set(ByVal Value As String)
            strix = Value
        End Set
    End Property


    <ComVisible(True)> Public Function ns_xi(ByVal index As Integer) As Single
        ' An out-of-range index is caught here rather than raised to the COM caller. The function
        ' then returns its default 0 with the error fields set.
        On Error GoTo L0
        ClearErrorProps()
        ' The index is passed through unchanged. CalcGraphics reads the NS arrays from 1 under
        ' OriginalPRISAVIA and from 0 under EC2_2004, so which indices are filled depends on the
        ' design code.
        ns_xi = NS.xi(index)
        Exit Function
L0:     'error handler
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Function ns_xi"
    End Function


    <ComVisible(True)> Public Function ns_vi(ByVal index As Integer) As Single
        On Error GoTo L0
        ' Unlike ns_xi, this does not call ClearErrorProps first, so a successful read leaves any
        ' earlier error readable. ns_defii, ns_defAi and ns_defDi behave the same way.
        ns_vi = NS.Vi(index)
        Exit Function
L0:     'error handler
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Function ns_vi"
    End Function

    <ComVisible(True)> Public Function ns_defii(ByVal index As Integer) As Single
        On Error GoTo L0
        ' NS.defii is also the first term of DefTa in CalcGraphics, so this returns the raw
        ' analysis value before interpolation, the added terms and any sign flip.
        ns_defii = NS.defii(index)
        Exit Function
L0:     'error handler
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Function ns_defii"
    End Function

    <ComVisible(True)> Public Function ns_defAi(ByVal index As Integer) As Single
        On Error GoTo L0
        ns_defAi = NS.defAi(index)
        Exit Function
L0:     'error handler
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Function ns_defAi"
    End Function

    <ComVisible(True)> Public Function ns_defDi(ByVal index As Integer) As Single
        On Error GoTo L0
        ' Reads NS.defDi, which the graphics code does not use. A bad index sets the error and
        ' returns 0.
        ns_defDi = NS.defDi(index)
        Exit Function
L0:     'error handler
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Function ns_defDi"
    End Function


    <ComVisible(True)> Public Property deck_LongShearMeth() As Integer
        Get
            ' CInt converts the staged value on read. SetGlobalsFromProps copies
            ' ldeck_longShearMeth to Deck.LongShearMeth.
            deck_LongShearMeth = CInt(ldeck_longShearMeth)
        End Get
        Set(ByVal Value As Integer)
            ldeck_longShearMeth = Value
        End Set
    End Property

    <ComVisible(True)> Public Property deck_BendingWebCrushingMethod() As Integer
        Get
            ' Staged in ldeck_BendingWebCrushingMethod and copied to Deck.BendingWebCrushingMethod
            ' by SetGlobalsFromProps.
            deck_BendingWebCrushingMethod = ldeck_BendingWebCrushingMethod
        End Get
        Set(ByVal Value As Integer)
            ldeck_BendingWebCrushingMethod = Value
        End Set
    End Property
End Class
End Namespace
