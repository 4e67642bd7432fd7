' Provides shared helpers for the slab design routines. These helpers pick standard welded mesh
' and bar sizes to meet minimum reinforcement rules, look up concrete and stud data, estimate
' reinforcement self-weight, clear stored results and write a plain-text log. All of them work
' through shared globals such as Mesh, Bar, Slab, Deck, Fire, lLoad, ufs, CS and NS rather than
' through return values. MinimumMesh works out the demanded mesh area and then calls
' MinMeshUsingSimpleMethod or MinimumBar, which try sizes from smallest to largest against the
' fire and cover checks. SelectMesh and getMeshdia then turn the chosen area into a mesh name,
' diameter and area. Each fire check reports through ufs.Fire, so that value is set back to 0
' after every trial.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports lorvara_EC_CommonLib.lorvaraEurocodeLibrary

''' <summary>
''' Holds no data of its own; every routine reads and writes the shared globals, so the order in
''' which callers run these routines decides what values each one sees.
''' </summary>
Module modUTIL
    '--------------------------------------'
    '                                      '
    '       USED BY FIRE + the others      '
    '                                      '
    '--------------------------------------'

    Public Sub ConcProp()
        'Finds and sets the material properties

        On Error Resume Next

        ' Because On Error Resume Next is active, an error inside SetConcPro does not stop this
        ' routine. The Slab fields then keep whatever values they held before, and bad_data is
        ' still set to 0.
        Call SetConcPro()
        bad_data = 0
    End Sub

    '--------------------------------------'
    '                                      '
    '       USED BY UTILITIES              '
    '                                      '
    '--------------------------------------'
    Public Sub getMeshdia()
        'looks up an array for the diameter of reinforcement
        Select Case Mesh.type
            ' Sets the wire diameter from the mesh name. The "2x" names share the diameter of
            ' their single-layer mesh, so "2xA193" and "A193" both give 7. Any name not listed
            ' here, such as "2x668" or a message string, leaves Mesh.dia unchanged.
            Case "A98"
                Mesh.dia = 5
            Case "A142"
                Mesh.dia = 6
            Case "A193"
                Mesh.dia = 7
            Case "A252"
                Mesh.dia = 8
            Case "A393"
                Mesh.dia = 10
            Case "2xA142"
                Mesh.dia = 6
            Case "2xA193"
                Mesh.dia = 7
            Case "2xA252"
                Mesh.dia = 8
            Case "2xA393"
                Mesh.dia = 10
            Case "668"
                Mesh.dia = 4
            Case "665"
                Mesh.dia = 5.3
            Case "664"
                Mesh.dia = 6
            Case "663"
                Mesh.dia = 6.3
            Case "662"
                Mesh.dia = 7.1
            Case "661"
                Mesh.dia = 7.5
        End Select

        ' Sets Mesh.A from the name, and from Mesh.layer for single-layer names. When layer is not
        ' 1, the area is doubled and the name is rewritten to its "2x" form; for example "A193"
        ' with layer 2 becomes "2xA193" with area 386. This step runs after the diameter lookup,
        ' so the diameter is always taken from the name as it was on entry.
        Select Case Mesh.type
            Case "668"
                If Mesh.layer = 1 Then
                    Mesh.A = 83.8
                Else
                    Mesh.A = 167.6
                    Mesh.type = "2x668"
                End If
            Case "665"
                If Mesh.layer = 1 Then
                    Mesh.A = 147.2
                Else
                    Mesh.A = 294.4
                    Mesh.type = "2x665"
                End If
            Case "664"
                If Mesh.layer = 1 Then
                    Mesh.A = 185.6
                Else
                    Mesh.A = 371.2
                    Mesh.type = "2x664"
                End If
            Case "663"
                If Mesh.layer = 1 Then
                    Mesh.A = 207.9
                Else
                    Mesh.A = 415.8
                    Mesh.type = "2x663"
                End If
            Case "662"
                If Mesh.layer = 1 Then
                    Mesh.A = 264.1
                Else
                    Mesh.A = 528.2
                    Mesh.type = "2x662"
                End If
            Case "661"
                If Mesh.layer = 1 Then
                    Mesh.A = 294.7
                Else
                    Mesh.A = 589.4
                    Mesh.type = "2x661"
                End If
            Case "A98"
                If Mesh.layer = 1 Then
                    Mesh.A = 98
                Else
                    Mesh.A = 196
                    Mesh.type = "2xA98"
                End If
            Case "A142"
                If Mesh.layer = 1 Then
                    Mesh.A = 142
                Else
                    Mesh.A = 284
                    Mesh.type = "2xA142"
                End If
            Case "A193"
                If Mesh.layer = 1 Then
                    Mesh.A = 193
                Else
                    Mesh.A = 386
                    Mesh.type = "2xA193"
                End If
            Case "A252"
                If Mesh.layer = 1 Then
                    Mesh.A = 252
                Else
                    Mesh.A = 504
                    Mesh.type = "2xA252"
                End If
            Case "A393"
                If Mesh.layer = 1 Then
                    Mesh.A = 393
                Else
                    Mesh.A = 786
                    Mesh.type = "2xA393"
                End If
            ' Names that are already in "2x" form take the doubled area whatever Mesh.layer is, so
            ' a second call on a renamed mesh gives the same area again.
            Case "2xA142"
                Mesh.A = 284
            Case "2xA193"
                Mesh.A = 386
            Case "2xA252"
                Mesh.A = 504
            Case "2xA393"
                Mesh.A = 786
        End Select
    End Sub

    ''' <summary>
    ''' Scans from index 1 upward, so element 0 of yy is never considered. Pos must have at least as
    ''' many elements as yy. With a strict greater-than test, the first of several equal maxima
    ''' keeps its position. If yy has no element above index 0, Valmax stays at negative infinity
    ''' and Pos_max is left as passed in.
    ''' </summary>
    Public Sub FindMax(ByVal yy() As Single, ByVal Pos() As Single, ByRef Valmax As Single, ByRef Pos_max As Single)

        'Purpose : Finds maximum value and position of
        '          maximum value in an array
        '
        'Inputs  : yy() Data set whose maximum position and value
        '              need to be found
        '          Pos() Corresponding positions of the input data set
        '
        'Outputs : Valmax Maximum value of the input data set
        '          Pos_max  Corresponding position of the maximum value

        Dim i As Single

        ' Starting at negative infinity lets any finite first value replace the start value,
        ' whatever its sign.
        Valmax = Single.NegativeInfinity
        For i = 1 To UBound(yy)
            If yy(i) > Valmax Then
                Valmax = yy(i)
                Pos_max = Pos(i)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Mirror of FindMax. The output named Valmax receives the smallest value, and Position_max
    ''' receives the position of its first occurrence. Index 0 is skipped here too, and if nothing
    ''' is scanned the result stays at positive infinity.
    ''' </summary>
    Public Sub FindMin(ByVal Mat1() As Single, ByVal Posi() As Single, ByRef Valmax As Single, ByRef Position_max As Single)

        'Purpose : Finds minimum value and position of
        '          minimum value in an array
        '
        'Inputs  : Mat1() Data set whose minimum position and value
        '              need to be found
        '          Posi() Corresponding positions of the input data set
        '
        'Outputs : Valmax Minimum value of the input data set
        '          Position_max  Corresponding position of the minimum value

        Dim i As Single

        Valmax = Single.PositiveInfinity

        For i = 1 To UBound(Mat1)
            If Mat1(i) < Valmax Then
                Valmax = Mat1(i)
                Position_max = Posi(i)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' On a tie, b is returned. The arguments are passed ByRef but are never changed.
    ''' </summary>
    Public Function MAX(ByRef A As Single, ByRef b As Single) As Single
        If (A > b) Then
            MAX = A
        Else
            MAX = b
        End If
    End Function

    ''' <summary>
    ''' On a tie, b is returned; the ByRef arguments are only read.
    ''' </summary>
    Public Function MIN(ByRef A As Single, ByRef b As Single) As Single
        If (A < b) Then
            MIN = A
        Else
            MIN = b
        End If
    End Function

    ''' <summary>
    ''' For the same ConcNo the two codes read different rows of ConcreteData: row ConcNo+8 for
    ''' BS5950 and row ConcNo+1 otherwise, so ConcNo = 2 reads row 10 or row 3. The BS branch sets
    ''' only class and fcu. The other branch sets fck and the two tensile values and leaves fcu as
    ''' it was.
    ''' </summary>
    Public Sub SetConcPro()

        ' Finds and sets the material properties

        If curProject.icode = design_code.BS5950 Then 
            Slab.class_Renamed = ConcreteData(ConcNo + 8).class_Renamed
            Slab.fcu = ConcreteData(ConcNo + 8).fcu
        Else
            Slab.class_Renamed = ConcreteData(ConcNo + 1).class_Renamed
            Slab.fck = ConcreteData(ConcNo + 1).fck
            Slab.fctk05 = ConcreteData(ConcNo + 1).fctk05
            Slab.fctk95 = ConcreteData(ConcNo + 1).fctk95
        End If
    End Sub

    Public Sub SetBoxVal()
    End Sub

    ''' <summary>
    ''' Clears the reported mesh, the reported bar and the cover limit before any work, so results
    ''' from an earlier run cannot survive when the user has switched off the calculations below.
    ''' </summary>
    Public Sub MinimumMesh(ByRef FAIL As Boolean, ByRef ErrMsg As String)
        Mesh.CalculatedMesh = ""
        Bar.CalculatedBar = ""
        Mesh.limitCover = 0

        ' Name: MinimumMesh
        ' Purpose : Determinse the minimum mesh required to satisfy the spcification for minimum mesh reinforcement

        Dim MinMesh As Single
        Dim MinMeshSMD, MinMeshPRD As Single
        Dim MinMeshFire As Single
        Dim MinMeshSIMPLE As Single
        Dim Indbar As Boolean

        ' Limitation of crack widths
        ' For composite slabs, minimum meseh reinforcement is provided to ensure that, in regions of sagging bending
        ' ductile behavior is followed without fracture of the reinforcement.
        If curProject.icode = design_code.BS5950 Then  
            ' NUMALL and NUMALR count the hogging-span rows and cantilever rows in lLoad (see
            ' MinimumTransverseBar). With neither present, this demand is zero. Otherwise the
            ' formula reduces to 2 × (Slab.h − Deck.h); for example, 130 and 60 give 140, which
            ' SelectMesh meets with A142.
            If (NUMALL = 0 And NUMALR = 0) Then
                MinMeshSMD = 0
            Else
                MinMeshSMD = 200 * (Slab.h - Deck.h) / 100
            End If

            ' A single span needs 1 × (Slab.h − Deck.h), so 130 and 60 give 70. Multiple spans use
            ' 0.1% of Slab.AcGross instead.
            If SpanType = spanType_index.stSINGLE Then
                MinMeshPRD = 100 * (Slab.h - Deck.h) / 100
            Else
                ' SpanTYpe = stMULT
                MinMeshPRD = 0.1 * Slab.AcGross / 100
            End If
        Else
            ' Outside BS5950 only one demand applies. It is 2 × (Slab.h − Deck.h) for re-entrant
            ' decks and 4 × (Slab.h − Deck.h) for any other profile; for example, a 70 mm depth
            ' gives 140 or 280, and 280 leads SelectMesh to A393.
            MinMeshSMD = 0
            If Deck.Prop = DPROP.ktRE_ENTRANT Then
                MinMeshPRD = 200 * (Slab.h - Deck.h) / 100
            Else
                MinMeshPRD = 400 * (Slab.h - Deck.h) / 100
            End If
        End If

        ' Minimum shear bond requirements
        If (curProject.icode = design_code.BS5950 And Fire.Meth = stSimple) Or (curProject.icode = design_code.EC3_EC4 And Fire.FireEuroMeth =  en_FireEuroMeth.UK_NCCI_Method) Then
            ' Reached for BS5950 with the simple fire method, or for Eurocode with the UK NCCI
            ' fire method. Here the mesh must also be large enough to pass the fire and cover
            ' checks.
            MinMeshFire = 0

            Dim indMesh As Boolean
            indMesh = False
            ' When the user has not asked for a calculated mesh, Mesh.type keeps its input value.
            ' FAIL, and its copy in indMesh, come from the last mesh tried.
            If UserselectedCalulateMinMesh = True Then
                MinMeshSIMPLE = MinMeshUsingSimpleMethod(FAIL)
                indMesh = FAIL
                ' Takes the largest of the three demands. For example, 0, 140 and a simple-method
                ' result of 252 give 252, which SelectMesh meets with A252.
                MinMesh = Math.Max(Math.Max(MinMeshSMD, MinMeshPRD), MinMeshSIMPLE)
                ' SelectMesh also writes Mesh.type itself, and its getMeshdia call may rename it
                ' for two layers. Assigning the returned string here puts back the name SelectMesh
                ' chose before that renaming.
                Mesh.type = SelectMesh(MinMesh)
                Mesh.CalculatedMesh = Mesh.type
            End If
        Else
            ' With no fire demand on the mesh, the mesh follows only the two geometric demands,
            ' and the fire requirement is met through a bar instead.
            If UserselectedCalulateMinMesh = True Then
                MinMesh = MAX(MinMeshSMD, MinMeshPRD)
                Mesh.type = SelectMesh(MinMesh)
                Mesh.CalculatedMesh = Mesh.type
            End If
            Indbar = False
            If UserselectedCalulateMinBar = True Then
                ' MinimumBar passes its outcome back through FAIL. For a 30-minute fire period the
                ' bar it found is discarded: the reported bar is blanked and its area and diameter
                ' are set to zero.
                MinimumBar(FAIL)
                Indbar = FAIL
                If Fire.prd = 30 Then
                    Bar.CalculatedBar = ""
                    Bar.A = 0
                    Bar.dia = 0
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' FAIL is cleared first and then set by MinBarfromFire. The area it returns is not used here,
    ''' but it has already written Bar.dia, Bar.A, Bar.Apm and Bar.CalculatedBar.
    ''' </summary>
    Public Sub MinimumBar(ByRef FAIL As Boolean)
        'to define the diameter of reinforcing bar

        Dim MinbarFIRE As Single

        FAIL = False  'Modified
        MinbarFIRE = MinBarfromFire(FAIL)
    End Sub
    ''' <summary>
    ''' The tests run from the largest area to the smallest, and each one that holds overwrites the
    ''' previous choice, so the result is the smallest standard mesh whose area is at least MinMesh.
    ''' For example, 200 passes 786, 504, 393 and 252 but not 193, giving A252 with area 252.
    ''' </summary>
    Public Function SelectMesh(ByVal MinMesh As Single) As String
        'Selects adequate mesh for given area of reinforcement and diameter
        Dim meshA(6) As Single

        meshA(1) = 786.0#
        meshA(2) = 504.0#
        meshA(3) = 393.0#
        meshA(4) = 252.0#
        meshA(5) = 193.0#
        meshA(6) = 142.0#

        ' Remains as the result when MinMesh exceeds 786. getMeshdia matches no case for this
        ' text, so Mesh.A and Mesh.dia then keep their earlier values.
        Mesh.type = "Not possible to provide adequate mesh reinforcement"
        If MinMesh <= meshA(1) Then
            Mesh.type = "2xA393"
            Mesh.A = meshA(1)
        End If
        If MinMesh <= meshA(2) Then
            Mesh.type = "2xA252"
            Mesh.A = meshA(2)
        End If
        If MinMesh <= meshA(3) Then
            Mesh.type = "A393"
            Mesh.A = meshA(3)
        End If
        If MinMesh <= meshA(4) Then
            Mesh.type = "A252"
            Mesh.A = meshA(4)
        End If
        If MinMesh <= meshA(5) Then
            Mesh.type = "A193"
            Mesh.A = meshA(5)
        End If
        If MinMesh <= meshA(6) Then
            Mesh.type = "A142"
            Mesh.A = meshA(6)
        End If

        ' The return value is taken before getMeshdia runs, so it is the name chosen above even if
        ' getMeshdia then renames Mesh.type for two layers.
        SelectMesh = Mesh.type

        'To Declare diameter in the Mesh Type
        Call getMeshdia()
    End Function
    ''' <summary>
    ''' Compares by exact equality on Single values, so only the six table areas are recognised. The
    ''' comparisons use the MeshA parameter, not the Mesh.A they update, so at most one of them
    ''' applies. An area of 786, or any value not in the table, leaves Mesh.type and Mesh.A as they
    ''' were and returns the current Mesh.type. For example, 252 gives "A393" with area 393.
    ''' </summary>
    Public Function NextMesh(ByVal MeshA As Single) As String
        ' Name: NextMesh
        ' Purpose : Given a mesh area, finds the next Largest mesh area
        ' Inputs
        '   MeshA

        Dim meshAreas(6) As Single

        meshAreas(1) = 786.0#
        meshAreas(2) = 504.0#
        meshAreas(3) = 393.0#
        meshAreas(4) = 252.0#
        meshAreas(5) = 193.0#
        meshAreas(6) = 142.0#

        If MeshA = meshAreas(2) Then
            ' The two-layer results are named "2 layers of …", not "2x…", so getMeshdia and
            ' chkCoverSMD do not recognise these names.
            Mesh.type = "2 layers of A393"
            Mesh.A = meshAreas(1)
        End If

        If MeshA = meshAreas(3) Then
            Mesh.type = "2 layers of A252"
            Mesh.A = meshAreas(2)
        End If

        If MeshA = meshAreas(4) Then
            Mesh.type = "A393"
            Mesh.A = meshAreas(3)
        End If

        If MeshA = meshAreas(5) Then
            Mesh.type = "A252"
            Mesh.A = meshAreas(4)
        End If
        If MeshA = meshAreas(6) Then
            Mesh.type = "A193"
            Mesh.A = meshAreas(5)
        End If


        NextMesh = Mesh.type
    End Function

    ''' <summary>
    ''' Tries the eight meshes from lightest to heaviest and stops at the first one that passes both
    ''' the fire check for the current code and the cover check. If none passes, the loop ends on
    ''' "2xA393", returns its area and leaves FAIL True.
    ''' </summary>
    Public Function MinMeshUsingSimpleMethod(ByRef FAIL As Boolean) As Single
        ' Name: MinMeshUsingSimpleMethod
        ' Purpose : Finds the minimum mess reinforcement required to satisfy the Simple methodod rules

        Const numMs As Short = 7
        Dim meshArr(numMs) As String
        Dim dum1 As Single
        Dim dum2 As Single

        meshArr(0) = "A142"
        meshArr(1) = "A193"
        meshArr(2) = "A252"
        meshArr(3) = "A393"
        meshArr(4) = "2xA142"
        meshArr(5) = "2xA193"
        meshArr(6) = "2xA252"
        meshArr(7) = "2xA393"

        Dim nn As Short
        ' numMs is 7 and the loop includes both ends, so indexes 0 to 7 cover all eight entries of
        ' meshArr.
        For nn = 0 To numMs
            Mesh.type = Trim(meshArr(nn))

            ' Reads the area from the name. For "A142", Mid from position 2 gives "142". For
            ' "2xA193", Mid from position 4 gives "193", which is doubled to 386.
            If Len(Mesh.type) <= 4 Then
                Mesh.A = Val(Mid(Mesh.type, 2, 3))
            Else
                Mesh.A = Val(Mid(Mesh.type, 4, 3)) * 2
            End If

            ' Fills Mesh.dia. When Mesh.layer is not 1, it also doubles the area of a single-layer
            ' name and renames it, so "A142" is then tested as "2xA142" with area 284.
            Call getMeshdia()

            ' A fresh result object is made on each pass for the BS5950 check. The Eurocode check
            ' writes into rslt_pim.slab_res6_fire instead.
            Dim slab_res6_Const As New lorvara_EC_CommonLib.lorvaraEurocodeLibrary.EC_slab_member_check.EC_slab_PIM.pim_results_type
            Select Case curProject.icode
                Case design_code.BS5950
                    Call chkFire(FAIL, FIL1, FIL2, dum1, dum2, slab_res6_Const)
                Case design_code.EC3_EC4

                    Call chkEuroFire(FAIL, FIL1, FIL2, dum1, dum2, rslt_pim.slab_res6_fire)
            End Select

            ' The pass or fail is decided from ufs.Fire above 1, replacing whatever FAIL the check
            ' routine set. ufs.Fire is then cleared so this trial's value does not carry into the
            ' next mesh.
            If ufs.Fire > 1 Then FAIL = True Else FAIL = False
            ufs.Fire = 0  'reset to 0 when checking different mesh
            Dim indfail As Boolean
            ' The cover check can only turn a pass into a failure; it never clears a fire failure.
            Call chkCoverSMD(indfail)
            If indfail = True Then FAIL = True
            ' Leaving at the first pass keeps the lightest adequate mesh in Mesh.type and Mesh.A.
            If FAIL = False Then Exit For
        Next nn

        MinMeshUsingSimpleMethod = Mesh.A
    End Function

    ''' <summary>
    ''' Always returns 1.
    ''' </summary>
    Public Function ConcreteAtSupport() As Single
        ConcreteAtSupport = 1
    End Function
    ''' <summary>
    ''' Runs the BS5950 fire check once on the current mesh, whatever the design code. The outcome
    ''' is passed back through FAIL, which is derived from ufs.Fire above 1.
    ''' </summary>
    Public Function FireResistanceFEMethod(ByRef FAIL As Boolean) As Boolean
        Dim dum1 As Single
        Dim dum2 As Single

        Dim slab_res6_const As New lorvara_EC_CommonLib.lorvaraEurocodeLibrary.EC_slab_member_check.EC_slab_PIM.pim_results_type
        Call chkFire(FAIL, FIL1, FIL2, dum1, dum2, slab_res6_const)
        If ufs.Fire > 1 Then FAIL = True Else FAIL = False
        ufs.Fire = 0  'reset to 0 when checking different mesh
    End Function

    ''' <summary>
    ''' Tries bar diameters from smallest to largest and keeps the first one that passes the fire
    ''' check for the current code. If none passes, Bar.dia is left at 32. The per-metre area of
    ''' that bar is returned and also stored in Bar.
    ''' </summary>
    Public Function MinBarfromFire(ByRef FAIL As Boolean) As Single
        Const numBarsMax As Short = 8
        Dim BarArea As Single
        Dim dum1 As Single
        Dim dum2 As Single

        Dim fibre_start_indicator As Boolean = False
        If Slab.reinfType = reinforcement_type.rtFibre Then fibre_start_indicator = True
        'this is a patch
        Dim bar_start_loc As Integer = -1

        ' For fibre-reinforced slabs the search starts at index 0, a zero diameter, so fibres
        ' alone are tried before any bar. Mesh slabs start at 6 mm.
        If fibre_start_indicator = True Then
            bar_start_loc = 0
        Else
            bar_start_loc = 1
        End If

        Dim BarSizes(numBarsMax) As Short
        BarSizes(0) = 0
        BarSizes(1) = 6
        BarSizes(2) = 8
        BarSizes(3) = 10
        BarSizes(4) = 12
        BarSizes(5) = 16
        BarSizes(6) = 20
        BarSizes(7) = 25
        BarSizes(8) = 32

        Dim xx As Short
        ' BarSizes has indexes 0 to 8, so Length − 1 is 8 and every size up to 32 is reached.
        For xx = bar_start_loc To BarSizes.Length - 1

            Bar.dia = BarSizes(xx)

            Dim slab_res6_Const As New lorvara_EC_CommonLib.lorvaraEurocodeLibrary.EC_slab_member_check.EC_slab_PIM.pim_results_type
            Select Case curProject.icode
                Case design_code.BS5950
                    Call chkFire(FAIL, FIL1, FIL2, dum1, dum2, slab_res6_Const)
                Case design_code.EC3_EC4
                    Call chkEuroFire(FAIL, FIL1, FIL2, dum1, dum2, rslt_pim.slab_res6_fire)
            End Select
            ' As in the mesh search, ufs.Fire above 1 decides the outcome, and it is cleared
            ' before the next diameter is tried.
            If ufs.Fire > 1 Then
                FAIL = True
            Else
                FAIL = False
            End If
            ufs.Fire = 0  'reset to 0 when checking different bar
            If FAIL = True Then
            Else
                Exit For
            End If
        Next xx

        ' This is the area of one bar; 12 mm gives about 113.1. A zero diameter gives 0.
        BarArea = 3.1415926 * Bar.dia ^ 2 / 4
        Bar.A = BarArea

        ' Spreads one bar per Deck.st over 1000. For example, 113.1 with st = 300 gives about 377.
        BarArea = Bar.A * 1000 / Deck.st
        Bar.Apm = BarArea
        MinBarfromFire = BarArea
        ' The numeric diameter is turned into text by implicit conversion under Option Strict Off,
        ' so 12 becomes "12".
        Bar.CalculatedBar = Bar.dia  'sets the calculated bar diameter
    End Function
    ''' <summary>
    ''' Marks the spans and cantilevers that need hogging bars and returns the largest added bar
    ''' area required: either 0 or 0.2 × Deck.Ape. Columns 14 and 15 of each row are cleared first
    ''' and then set to −1 and to a bar-count code for rows of type "L".
    ''' </summary>
    Public Sub MinimumTransverseBar(ByRef AddBarReinf As Single)
        ' Note that this function is applicable to the case of hogging reinforcement

        Dim BTRM As Single
        Dim i As Integer
        Dim L As Single
        Dim LL As Single
        Dim effSpan As Single

        BTRM = 0.0#

        ' We need to find if the member has been analysed as a continuous member and whether the
        ' member has any cantilevers

        ' DO THIS W/ SPAN
        For i = 1 To NUMALL

            lLoad.ALL(i, 14) = 0  'intitialize moment from continuous hogging reinf. (kNm/m)
            lLoad.ALL(i, 15) = 0  'Initialize both. no. of bars and distance that the bar extends beyond the inner edge of col./wall
            '                               This is required for steel determination in 5950 and punching in EC4
            If lLoad.ALLt(i) = "L" Then
                ' Columns 4 and 5 hold the span ends in mm, so 1000 and 6000 give 5 m. LL
                ' multiplies column 1 by that length, and L divides column 1 by column 2 and
                ' scales by 1000.
                effSpan = (lLoad.ALL(i, 5) - lLoad.ALL(i, 4)) / 1000 'length of continuous hogging span(m)
                LL = lLoad.ALL(i, 1) * effSpan                      'total load on a span (kN/m*length of continuous hogging span m)
                L = lLoad.ALL(i, 1) / lLoad.ALL(i, 2) * 1000        'spacing of ribs (mm)
                ' The decision table is as follows. If LL > 7.5 and L > 5, the code is 3. If LL >
                ' 7.5 and L ≤ 5, the code is 1. If LL ≤ 7.5 and L > 5, the code is 2. In those
                ' three cases the added area rises to 0.2 × Deck.Ape. If LL ≤ 7.5 and L ≤ 5, the
                ' row stays at zero.
                If LL > 7.5 Then
                    If L > 5 Then
                        lLoad.ALL(i, 14) = -1 'moment to be redistributed later
                        lLoad.ALL(i, 15) = 3 'nobars required with edge extension length=0.3L
                    Else
                        lLoad.ALL(i, 14) = -1
                        lLoad.ALL(i, 15) = 1 'nobars required with edge extension length=0.15L
                    End If

                    BTRM = Math.Max(BTRM, (0.2 * Deck.Ape))
                Else
                    If L > 5 Then
                        lLoad.ALL(i, 14) = -1
                        lLoad.ALL(i, 15) = 2 'nobars required with edge extension length=0.2L
                        BTRM = Math.Max(BTRM, (0.2 * Deck.Ape))
                    End If
                End If
            End If
        Next i
        '  Do this for cantilevers
        For i = 1 To NUMALR
            lLoad.ALR(i, 14) = 0
            lLoad.ALR(i, 15) = 0
            If lLoad.ALRt(i) = "L" Then
                ' Cantilevers use only the L test: above 5 they get code 2 and the added area. The
                ' other branch leaves BTRM unchanged, because BTRM is never negative.
                L = lLoad.ALR(i, 1) / lLoad.ALR(i, 2) * 1000 'spacing of ribs (mm)
                If L > 5 Then
                    BTRM = Math.Max(BTRM, (0.2 * Deck.Ape))
                    lLoad.ALR(i, 14) = -1
                    lLoad.ALR(i, 15) = 2 'nobars required with edge extension length=0.2L
                Else
                    BTRM = Math.Max(BTRM, 0)
                End If
            End If
        Next i
        AddBarReinf = BTRM
    End Sub
    ''' <summary>
    ''' Qk depends on the stud diameter and on fcu tested only at exactly 25, 30 and 35. Any other
    ''' fcu, such as 40 or 32, falls through to the top value. For example, 19 mm at fcu 30 gives
    ''' 100 and 16 mm at fcu 30 gives 74. Any stud diameter other than 16 or 19 leaves Qk at 0.
    ''' </summary>
    Public Sub Table5(ByRef Qk As Single)
        ' XXXXXXXXXX  Note that Annex D of Eurocode 4 is used to design stud connectors - Code needs to be modified
        ' The above annex replaces Table 5.2 and code is modified


        '    Note Table 5 : Characteristic shear resistance for Nelson studs N_Rk [kN] - RIBBED SLABS
        '                    in solid concrete, fck = 25 N/mm**2

        '                                       SHEAR STUD CHARACTERISTIC RESISTANCE : N_Rk [kN]
        '                                       ------------------------------------------------
        '        Stud
        '        Dia.                              Compressive strength of concrete fck in N/mm**2
        '      [mm]
        '    19      95  100   104    109
        '    16      70   72    78     82
        '
        ' THIS TABLE IS NOT IN THE NEW CODE & HAS BEEN UPDATED FOR FCU AS BELOW:-
        '    19      95  100   104    109
        '    16      70   74    78     82
        '
        ' Note that the same stud characteristic resistance is applied for both dia=16 and 19mm. (N_Rk  [kN])

        Qk = 0.0#  ' if dia=20mm, fcu=25
        If Stud.dia = 19 Then
            If Slab.fcu = 25 Then
                Qk = 95
            Else

                If Slab.fcu = 30 Then
                    Qk = 100
                Else
                    If Slab.fcu = 35 Then
                        Qk = 104
                    Else
                        Qk = 109
                    End If
                End If
            End If
        Else
            If Stud.dia = 16 Then
                If Slab.fcu = 25 Then
                    Qk = 70
                Else
                    If Slab.fcu = 30 Then
                        Qk = 74
                    Else
                        If Slab.fcu = 35 Then
                            Qk = 78
                        Else
                            Qk = 82
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts bar and mesh areas into load using a steel density of 7850 and g = 9.81, with 15%
    ''' added. For example, 10 mm bars at st = 300 give about 78.5 mm² × 3.33 bars, which is about
    ''' 0.020 kN/m and 0.023 after the 15%. The total is both returned and stored in lLoad.reinft.
    ''' </summary>
    Public Sub getReinfMass(ByRef Load_reinft As Double)
        Dim SpacBar As Single
        Dim BarsPerM As Single

        SpacBar = 3.1415926 * (Bar.dia / 2) ^ 2   'mm
        SpacBar = SpacBar / 1000000       ' m
        SpacBar = SpacBar * 7850        'kg/m
        BarsPerM = 1 * 1000 / Deck.st           'number of bars per m
        SpacBar = SpacBar * BarsPerM
        SpacBar = SpacBar * 9.81 / 1000 ' (kN/m)
        SpacBar = 1.15 * SpacBar      'unplanned items are 15% extra of the planned ones (kN/m)
        Bar.wt = SpacBar

        ' The mesh area is doubled before the 15% allowance. For example, A142 gives 142e-6 × 7850
        ' × 9.81 / 1000 × 2 × 1.15, which is about 0.025.
        SpacBar = Mesh.A / 1000000  'mm to m
        SpacBar = SpacBar * 7850    'kg/m**2 (say)
        SpacBar = SpacBar * 9.81 / 1000 'kN/m**2
        SpacBar = SpacBar * 2 * 1.15    'unplanned items are 15% extra of the planned ones
        Mesh.wt = SpacBar
        Load_reinft = Bar.wt + Mesh.wt
        lLoad.reinft = Load_reinft
    End Sub

    ''' <summary>
    ''' Sets the stored results and intermediate values to zero, blank text or False so that a
    ''' following check starts clean. Inputs such as Mesh.type, Mesh.cover and Slab.h are not
    ''' touched.
    ''' </summary>
    Public Sub outputReset()

        ' Initialize after ult state checks with
        ' propped slab as only the results form the simple case will be
        ' used in limit state checks



        ufs.aa = 0
        ufs.bb = 0
        ufs.cc = 0
        ufs.dd = 0
        ufs.ee = 0
        ufs.ee1 = 0
        ufs.ee2 = 0
        Deck.Leff = 0
        lLoad.dld = 0
        lLoad.dlcW = 0
        CS.Def = 0
        CS.Def1 = 0
        CS.Vr = 0
        CS.Va = 0
        CS.Pw = 0
        CS.Map = 0
        CS.MrP = 0
        ufs.aaP = 0
        CS.Man = 0
        CS.MrN = 0
        CS.VaW = 0
        CS.ManW = 0
        ufs.aaN = 0
        lLoad.dlcD = 0
        ufs.ff = 0
        ufs.gg = 0
        ufs.hh = 0
        ufs.pp = 0
        ufs.ii = 0
        ufs.jj = 0
        ufs.kk = 0
        ufs.ll = 0
        ufs.mm = 0

        ' Clears the results of the normal stage checks, the punching checks and the deck bending
        ' values.
        Slab.Leff = 0
        NS.Lv = 0
        NS.Vas = 0
        Deck.dd = 0
        NS.V_deck = 0
        NS.V_bar = 0
        NS.V_stud = 0
        NS.VS = 0
        NS.Va = 0
        NS.Vr = 0
        Punch.shearA = 0
        Punch.punchVMax = 0
        Punch.punchVdes = 0
        NS.Map = 0

        Deck.dc = 0
        Deck.Fdeck = 0
        Deck.Fbar = 0
        Deck.ds_M = 0
        Deck.z = 0
        Deck.Fcon = 0
        NS.MrP = 0

        Slab.Ixu = 0
        Slab.Ixc = 0
        NS.Def = 0
        NS.DefA = 0

        ' Clears the fire results. ufs.Fire is cleared further down, which the fire searches rely
        ' on when they read it after each check.
        Fire.Leff = 0
        Fire.SLW = 0
        Fire.FIL2 = 0
        Fire.Ma = 0
        Fire.MposMax = 0
        Fire.Msag = 0
        Fire.Mhog = 0
        Fire.Mr = 0
        Out_fibre = False
        Deck.Ix_dyn = 0
        NS.DefD = 0
        Punch.failLoad = ""
        Punch.ds = 0
        Punch.W_total = 0
        Punch.loadType = 0

        CS.pdist = 0
        Mesh.limitCover = 0
        Mesh.CalculatedMesh = ""
        Bar.CalculatedBar = ""
        Slab.Ix_mean = 0
        Slab.Vcd = 0
        lLoad.reinft = 0

        lLoad.ssd = 0
        Fire.FIL1 = 0
        Fire.ilo = 0
        Fire.ilp = 0
        Punch.VS = 0
        Deck.clearSpan = 0
        Deck.db = 0
        Deck.ds_V = 0
        Deck.Ix_Long = 0
        Deck.Ix_mean = 0
        Slab.clearSpan = 0
        Fire.clearSpan = 0
        Fire.upLift = 0
        Stud.pa1 = 0
        Stud.pa2 = 0
        Stud.pa = 0
        lLoad.dlc = 0
        ufs.Fire = 0
        Out_fibre = False
        OutputBendingDeflectionTable = False

        NS.udlT = 0
        NS.M_bar = 0
        NS.vc = 0
        NS.v = 0
        NS.VRc = 0
        NS.VRp = 0
        NS.tauRD = 0
        NS.kv = 0
        NS.eta = 0
        NS.DefP = 0
        NS.defpr = 0
        NS.Vpr = 0
        NS.pv_Renamed = 0
        NS.Man = 0
        NS.Av = 0
        NS.MposMax = 0
        NS.DiposMax = 0
        NS.DAposMax = 0
        NS.DDposMax = 0
        CS.udlT = 0
        CS.Vrv = 0
        CS.Vrb = 0
        CS.DefP = 0
        CS.Vpr = 0
        CS.pv_Renamed = 0
        CS.pb = 0
        CS.MaPn = 0
        CS.RLM = 0
        CS.RLP = 0
        CS.Vam = 0
        CS.xmP = 0
        CS.RcUP = 0
        CS.VaMMaxOverallShear = 0

        ' Clears the deck class and the values derived from it, along with the fibre results kept
        ' in module-level variables.
        Deck.class_Renamed = 0
        Deck.bR = 0
        Deck.rho = 0
        lLoad.dlcp = 0
        lLoad.cdLnPcrit = 0
        lLoad.cdLPcrit = 0
        lLoad.dlc_SuperPonding = 0
        Fire.FibreSpan = 0
        FibreMaxSupMom = 0
        Max_mom = 0
        Fire.UF2 = 0
        FibreMaxSpanLoc = 0
        FibreMaxSpanMom = 0
        Min_mom = 0
        Fire.UF1 = 0
        CS.Def1 = 0
        FibreForceinSteelDeck = 0
        FibreAppliedShear = 0
        FibreShearBondCapacity = 0
        FibreBondUnityFactor = 0

    End Sub

    ''' <summary>
    ''' Compares Mesh.cover with a minimum cover for each mesh name, and records that minimum and
    ''' the name checked. For example, A252 with cover 15 fails against a limit of 16. Names not
    ''' listed, such as "2x668" or a message string, pass and leave limitCover and CalculatedMesh as
    ''' they were.
    ''' </summary>
    Public Sub chkCoverSMD(ByRef Fail As Boolean)
        Fail = False
        Select Case Mesh.type

            Case "A142"
                If Mesh.cover < 15 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 15
                Mesh.CalculatedMesh = "A142"
            Case "A193"
                If Mesh.cover < 15 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 15
                Mesh.CalculatedMesh = "A193"
            Case "A252"
                If Mesh.cover < 16 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 16
                Mesh.CalculatedMesh = "A252"
            Case "A393"
                If Mesh.cover < 20 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 20
                Mesh.CalculatedMesh = "A393"
            Case "2xA142"
                If Mesh.cover < 18 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 18
                Mesh.CalculatedMesh = "2xA142"
            Case "2xA193"
                If Mesh.cover < 21 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 21
                Mesh.CalculatedMesh = "2xA193"
            Case "2xA252"
                If Mesh.cover < 24 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 24
                Mesh.CalculatedMesh = "2xA252"
            Case "2xA393"
                If Mesh.cover < 30 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 30
                Mesh.CalculatedMesh = "2xA393"
        End Select

        ' msgDisplay always mirrors the outcome, so a pass clears any earlier message flag.
        If Fail = True Then Mesh.msgDisplay = True Else Mesh.msgDisplay = False

    End Sub

    ''' <summary>
    ''' Appends the internal forces to the strix text buffer, one labelled line each, using the
    ''' default text conversion of each number. It never clears strix, so repeated calls add to the
    ''' buffer.
    ''' </summary>
    Friend Sub log_int_forces()
        strix &= vbLf & "Internal forces: " & vbLf
        strix &= ("----------------" & vbLf)
        strix &= ("CS.Map                    = " & CS.Map) & vbLf
        strix &= ("CS.RLP                    = " & CS.RLP) & vbLf
        strix &= ("CS.Va                     = " & CS.Va) & vbLf
        strix &= ("CS.xmP                    = " & CS.xmP) & vbLf
        strix &= ("CS.ManW                   = " & CS.ManW) & vbLf
        strix &= ("CS.Man                    = " & CS.Man) & vbLf
        strix &= ("CS.MaPn                   = " & CS.MaPn) & vbLf
        strix &= ("CS.RLM                    = " & CS.RLM) & vbLf
        strix &= ("CS.VaW                    = " & CS.VaW) & vbLf
        strix &= ("CS.Va                     = " & CS.Va) & vbLf
        strix &= ("CS.VaMW                   = " & CS.VaMW) & vbLf
        strix &= ("CS.VaM                    = " & CS.VaM) & vbLf
        strix &= ("CS.VaWMaxReac             = " & CS.VaWMaxReac) & vbLf
        strix &= ("CS.ManWMaxReac            = " & CS.ManWMaxReac) & vbLf
        strix &= ("CS.VaMWMaxReac            = " & CS.VaMWMaxReac) & vbLf
        strix &= ("CS.RaMaxEndReac           = " & CS.RaMaxEndReac) & vbLf
        strix &= ("CS.VaWMaxReac             = " & CS.VaWMaxReac) & vbLf
        strix &= ("CS.RaMaxEndReac           = " & CS.RaMaxEndReac) & vbLf
        strix &= ("CS.RaMaxEndReacPlastic    = " & CS.RaMaxEndReacPlastic) & vbLf
        strix &= ("CS.VaMMaxOverallShear     = " & CS.VaMMaxOverallShear) & vbLf
        strix &= ("CS.VAMWMaxIntermShear     = " & CS.VAMWMaxIntermShear) & vbLf
        strix &= ("CS.ManWMaxIntermShear     = " & CS.ManWMaxIntermShear) & vbLf
        strix &= ("CS.ManSLS                 = " & CS.ManSLS) & vbLf
        strix &= ("CS.VaSLSMaxHog            = " & CS.VaSLSMaxHog) & vbLf
        strix &= ("CS.VaSLS                  = " & CS.VaSLS) & vbLf
        strix &= ("CS.ManSLSMaxReact         = " & CS.ManSLSMaxReact) & vbLf
        strix &= ("CS.RcUP                   = " & CS.RcUP) & vbLf
        strix &= ("CS.def                    = " & CS.Def) & vbLf
        strix &= ("CS.def1                   = " & CS.Def1) & vbLf
        strix &= ("CS.pdist                  = " & CS.pdist) & vbLf

        Dim testStr As String = String.Empty
        ' IIf returns an Object; here it turns the ponding flag into fixed text.
        testStr = IIf(AnOptions.isPondingApplied = True, "TRUE", "FALSE")
        strix &= "Is ponding applied?         " & testStr & vbLf

        strix &= vbLf
    End Sub

    ''' <summary>
    ''' Appends a heading and all the input data in sections to strix. Like log_int_forces it only
    ''' appends, so text builds up across calls.
    ''' </summary>
    Friend Sub log_input_data()
        Dim codeStr As String = String.Empty
        Dim testStr As String = String.Empty

        ' Any code other than BS5950 is labelled Eurocode.
        If curProject.icode = design_code.BS5950 Then 
            codeStr = "British Standard"
        Else
            codeStr = "Eurocode"
        End If

        strix &= "***        PRISAVIA           ***" & vbLf
        strix &= "----------------------------" & vbLf
        strix &= ("Code: " & codeStr) & vbLf & vbLf
        strix &= ("***  Input Data") & vbLf
        strix &= vbLf & ("Deck section properties: " & Deck.Name) & vbLf
        strix &= ("------------------------") & vbLf
        strix &= ("Pw                    = " & Deck.Pw) & vbLf
        strix &= ("MfRd                  = " & Deck.MfRd) & vbLf
        strix &= ("MplRd                 = " & Deck.MplRd) & vbLf
        strix &= ("EIhog_k               = " & Deck.EIhog_k) & vbLf
        strix &= ("EIhog_m               = " & Deck.EIhog_m) & vbLf
        strix &= ("intRadius             = " & Deck.intRadius) & vbLf
        strix &= ("PNA                   = " & Deck.PNA) & vbLf
        strix &= ("tauuRD                = " & Deck.tau) & vbLf
        strix &= ("Ape                   = " & Deck.Ape) & vbLf
        strix &= ("Ap                    = " & Deck.Ap) & vbLf
        strix &= ("Ixh                   = " & Deck.Ixh) & vbLf
        strix &= ("WCC                   = " & Deck.WCC) & vbLf
        strix &= ("Vdove                 = " & Vdove) & vbLf
        strix &= ("tn                    = " & Deck.tn) & vbLf
        strix &= ("py                    = " & Deck.py) & vbLf
        strix &= ("pyR                   = " & Deck.pyR) & vbLf
        testStr = IIf(Deck.shutter = True, "TRUE", "FALSE")
        strix &= "Shutter               = " & testStr & vbLf
        strix &= ("h                     = " & Deck.h) & vbLf
        strix &= ("wtr                   = " & Deck.wtr) & vbLf
        strix &= ("wcr                   = " & Deck.wcr) & vbLf
        strix &= ("t                     = " & Deck.t) & vbLf
        strix &= ("st                    = " & Deck.st) & vbLf
        strix &= ("wt                    = " & Deck.wt) & vbLf
        strix &= ("yp(elas. neutral axis)= " & Deck.yp) & vbLf
        strix &= ("Ix                    = " & Deck.Ix) & vbLf
        strix &= ("MrP                   = " & Deck.MrP) & vbLf
        strix &= ("MrN                   = " & Deck.MrN) & vbLf
        strix &= ("Mr                    = " & Deck.Mr) & vbLf
        strix &= ("Kr                    = " & Deck.Kr) & vbLf
        strix &= ("bearingW              = " & Deck.bearingW) & vbLf
        testStr = IIf(AnOptions.SimplySupportedCS = True, "TRUE", "FALSE")
        strix &= "Deck simply supported : " & AnOptions.SimplySupportedCS & vbLf
        strix &= ("MP_lowerlimit         = " & Deck.MP_lowerlimit) & vbLf
        strix &= ("Interaction_limit     = " & Deck.Interaction_limit) & vbLf
        strix &= ("RP_factor             = " & Deck.RP_factor) & vbLf

        strix &= vbLf & ("Slab properties: ") & vbLf
        strix &= ("----------------") & vbLf
        strix &= ("Slab type             = " & Slab.type) & vbLf
        strix &= ("Slab class            = " & Slab.class_Renamed) & vbLf
        strix &= ("h                     = " & Slab.h) & vbLf
        strix &= ("alpha                 = " & Slab.alpha) & vbLf
        strix &= ("rhoW                  = " & Slab.rhoW) & vbLf
        strix &= ("rhoD                  = " & Slab.rhoD) & vbLf
        strix &= ("fcu                   = " & Slab.fcu) & vbLf
        strix &= ("screed depth [mm], hs = " & Slab.hs) & vbLf
        strix &= ("screed density        = " & Slab.RhoS) & vbLf
        ' Any reinforcement type other than rtFibre is reported as mesh.
        testStr = IIf(Slab.reinfType = reinforcement_type.rtFibre, "fibre", "mesh")
        strix &= ("mesh/fibre            = " & testStr) & vbLf
        strix &= ("pdlim                 = " & pdlim) & vbLf

        strix &= vbLf & ("Mesh properties: ") & vbLf
        strix &= ("----------------") & vbLf
        strix &= ("Mesh type             = " & Mesh.type) & vbLf
        strix &= ("cover                 = " & Mesh.cover) & vbLf
        strix &= ("py                    = " & Mesh.py) & vbLf
        strix &= ("layer                 = " & Mesh.layer) & vbLf

        strix &= vbLf & ("Reinforcement bar properties: ") & vbLf
        strix &= ("-----------------------------") & vbLf
        strix &= ("dia                   = " & Bar.dia) & vbLf
        strix &= ("py                    = " & Bar.py) & vbLf
        strix &= ("yr                    = " & Bar.yr) & vbLf

        strix &= vbLf & ("Stud properties: ") & vbLf
        strix &= ("----------------") & vbLf
        strix &= ("dia                   = " & Stud.dia) & vbLf
        strix &= ("number                = " & Stud.No) & vbLf
        testStr = IIf(Stud.Use = True, "TRUE", "FALSE")
        strix &= ("Stud use:               " & testStr) & vbLf

        strix &= vbLf & ("Loading: ") & vbLf
        strix &= ("--------") & vbLf
        strix &= ("occupancy imposed, ilo = " & lLoad.ilo) & vbLf
        strix &= ("screed and services, scs = " & lLoad.scs) & vbLf
        strix &= ("finishes, sfi          = " & lLoad.sfi) & vbLf
        strix &= ("partitions, ilp        = " & lLoad.ilp) & vbLf

        strix &= vbLf & ("Fire: ") & vbLf
        strix &= ("-----") & vbLf
        strix &= ("maximum fire resistance period in [min], prdmax = " & Fire.prdMax) & vbLf
        ' Any method other than stEngi is reported as the simple method.
        testStr = IIf(Fire.Meth = stEngi, "Fire Engineering Method", "Simple Method")
        strix &= ("fire design method     = " & testStr) & vbLf
        strix &= ("fire resistance period = " & Fire.prd) & vbLf
        strix &= ("proportion of live load considered to be non-permanent = " & Fire.Pro) & vbLf

        strix &= vbLf & ("Limits: ") & vbLf
        strix &= ("------") & vbLf
        strix &= ("deflection limit without ponding                           = " & lLoad.cdLnP) & vbLf
        strix &= ("deflection limit without ponding in absolute value [mm]    = " & lLoad.cdLAnP) & vbLf
        strix &= ("construction stage deflection limit                        = " & lLoad.cdL) & vbLf
        strix &= ("construction stage deflection limit in absolute value [mm] = " & lLoad.cdLA) & vbLf
        strix &= ("imposed load deflection limit                              = " & lLoad.idL) & vbLf
        strix &= ("imposed load deflection limit in absolute value [mm]       = " & lLoad.idLA) & vbLf
        strix &= ("total deflection limit                                     = " & lLoad.tdL) & vbLf
        strix &= ("total deflection limit in absolute value [mm]              = " & lLoad.tdLA) & vbLf
        strix &= ("natural frequency limit (Hz)                               = " & lLoad.NFL) & vbLf

        strix &= vbLf & ("Partial safety factors: ") & vbLf
        strix &= ("-----------------------") & vbLf
        ' Both the UK and the Eurocode partial factors are written, whatever code is active.
        strix &= ("partial safety factor for dead load                        = " & UKpsf.dead) & vbLf
        strix &= ("partial safety factor for super dead load                  = " & UKpsf.sdead) & vbLf
        strix &= ("partial safety factor for live load                        = " & UKpsf.live) & vbLf
        strix &= ("partial safety factor for fire                             = " & UKpsf.Fire) & vbLf
        strix &= ("Eurocode partial safety factor                             = " & Europsf.gamc) & vbLf
        strix &= ("Eurocode partial safety factor for gravity loading         = " & Europsf.gamg) & vbLf
        strix &= ("Eurocode partial safety factor                             = " & Europsf.gamm0) & vbLf
        strix &= ("Eurocode partial safety factor                             = " & Europsf.gamm1) & vbLf
        strix &= ("Eurocode partial safety factor for variable loading        = " & Europsf.gamq) & vbLf
        strix &= ("Eurocode partial safety factor                             = " & Europsf.gams) & vbLf
        strix &= ("Eurocode partial safety factor                             = " & Europsf.gamma_VS) & vbLf
    End Sub

End Module
