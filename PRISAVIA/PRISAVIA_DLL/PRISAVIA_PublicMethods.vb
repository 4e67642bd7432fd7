Option Strict Off
Option Explicit On
Imports lorvara_EC_CommonLib.lorvaraEurocodeTypes
Imports lorvara_EC_CommonLib.lorvaraEurocodeTypes.common.types
Imports lorvara_EC_CommonLib.lorvaraEurocodeSupportCalcs


Namespace PRISAVIA_DLL
Partial Public Class PRISAVIA

    ''' <summary>
    ''' Adds a distributed parallel load into the program. The load is added using dead and live
    ''' (in kPa). The loads start at loadStart and finish at loadEnd.
    ''' </summary>
    ''' <param name="dead">Dead Load as a distributed load in kPa</param>
    ''' <param name="live">Live Load as a distributed load in kPa</param>
    ''' <param name="b0">Clear distance between beams in mm</param>
    ''' <param name="tf">Thickness of beam flange in mm</param>
    ''' <param name="loadStart">Location of the start of the load in mm</param>
    ''' <param name="loadEnd">Location of the end of the load in mm</param>
    ''' <param name="WidthLimitSlabEdge">Location of the edge of the slab load in mm</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function addParallelLoad(ByVal dead As Single, ByVal live As Single, ByVal b0 As Single, ByVal tf As Single, _
        ByVal loadStart As Single, ByVal loadEnd As Single, Optional ByVal WidthLimitSlabEdge As Single = 99000) As Boolean
        ' Each call writes two rows at the next free position: a dead row typed "S", then a live
        ' row typed "L" with the same geometry, so index_all advances by 2. Columns 6 to 12 keep
        ' their previous contents.
        On Error GoTo L0
        ClearErrorProps()
        ' There is no bounds check here, so writing past lLoad.all raises an error that is caught
        ' at L0. If the live row fails, the dead row stays recorded and index_all has moved by
        ' one.
        lLoad.ALLt(index_all) = "S"
        lLoad.all(index_all, 1) = dead
        lLoad.all(index_all, 2) = b0
        lLoad.all(index_all, 3) = tf
        lLoad.all(index_all, 4) = loadStart
        lLoad.all(index_all, 5) = loadEnd
        lLoad.all(index_all, 13) = WidthLimitSlabEdge
        index_all = index_all + 1

        lLoad.ALLt(index_all) = "L"
        lLoad.all(index_all, 1) = live
        lLoad.all(index_all, 2) = b0
        lLoad.all(index_all, 3) = tf
        lLoad.all(index_all, 4) = loadStart
        lLoad.all(index_all, 5) = loadEnd
        lLoad.all(index_all, 13) = WidthLimitSlabEdge
        index_all = index_all + 1
        Return True
        Exit Function
L0:
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Method: addParallelLoad"
        Return False
    End Function

    ''' <summary>
    ''' Adds a distributed perpendicular load into the program. The load is added using dead
    ''' and live loads.
    ''' </summary>
    ''' <param name="dead">Dead Load as a PER METER distributed load</param>
    ''' <param name="live">Live Load as a PER METER distributed load</param>
    ''' <param name="b0">Clear distance between beams in mm</param>
    ''' <param name="tf">Thickness of beam flange in mm</param>
    ''' <param name="x">Location of the load along the span</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function addPerpendicularLoad(ByVal dead As Single, ByVal live As Single, _
        ByVal b0 As Single, ByVal tf As Single, ByVal x As Single) As Boolean
        On Error GoTo L0
        ClearErrorProps()
        ' Same two-row pattern as addParallelLoad, in lLoad.ALR: a dead "S" row then a live "L"
        ' row, each advancing index_alr.
        lLoad.ALRt(index_alr) = "S"
        lLoad.ALR(index_alr, 1) = dead
        lLoad.ALR(index_alr, 2) = b0
        lLoad.ALR(index_alr, 3) = tf
        lLoad.ALR(index_alr, 4) = x
        index_alr = index_alr + 1

        lLoad.ALRt(index_alr) = "L"
        lLoad.ALR(index_alr, 1) = live
        lLoad.ALR(index_alr, 2) = b0
        lLoad.ALR(index_alr, 3) = tf
        lLoad.ALR(index_alr, 4) = x
        index_alr = index_alr + 1
        Return True
        Exit Function
L0:     'error handler
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Method: addPerpendicularLoad"
        Return False
    End Function


    ''' <summary>
    ''' Gets the perpendicular loads as Arrays
    ''' </summary>
    ''' <param name="load_value">Load Value</param>
    ''' <param name="load_type">Load Type S,L,C</param>
    ''' <param name="b0">Bearing Distance on both sides of load</param>
    ''' <param name="tf">Bearing Flange Thickness</param>
    ''' <param name="x">Point of loading</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function getPerpendicularLoad(ByRef load_value() As Single, ByRef load_type() As String, ByRef b0() As Single, _
                                         ByRef tf() As Single, ByRef x() As Single) As Boolean
        ' No reinforcement arrays are passed, so getPerpendicularLoadMy creates and fills its own,
        ' and those are dropped on return.
        getPerpendicularLoadMy(load_value, load_type, b0, tf, x)
        Return True
    End Function
    Private Shared Function JsonDeserialize(Of T)(ByVal jsonString As String) As T
        Dim ser As New System.Runtime.Serialization.Json.DataContractJsonSerializer(GetType(T))
        ' The text is encoded as UTF-8 before parsing. Malformed JSON throws from ReadObject, and
        ' the JSON callers have no handler, so the exception reaches the COM client.
        Dim ms As New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(jsonString))
        Dim obj As T = CType(ser.ReadObject(ms), T)
        Return obj
    End Function
    Private Shared Function JsonSerialize(Of T)(ByVal tp As T) As String
        Dim ser As New System.Runtime.Serialization.Json.DataContractJsonSerializer(GetType(T))
        Dim ms As New System.IO.MemoryStream()
        ser.WriteObject(ms, tp)
        Dim jsonString As String = System.Text.Encoding.UTF8.GetString(ms.ToArray())
        ' The buffer is copied out with ToArray before the stream is closed.
        ms.Close()
        Return jsonString
    End Function


    ''' <summary>
    ''' Each argument is a JSON array. The arrays are resized and overwritten with the stored loads,
    ''' then returned re-encoded.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function getPerpendicularLoadJson(load_value As String, load_type As String,
                                             b0 As String, tf As String, x As String, load_reinfFlagALR As String, load_reinfTypeALR As String) As String
        Dim load_value1 As Single() = JsonDeserialize(Of Single())(load_value)
        Dim load_type1 As String()
        load_type1 = JsonDeserialize(Of String())(load_type)
        Dim b01 As Single()
        b01 = JsonDeserialize(Of Single())(b0)
        Dim tf1 As Single() = JsonDeserialize(Of Single())(tf)
        Dim x1 As Single() = JsonDeserialize(Of Single())(x)
        b01 = JsonDeserialize(Of Single())(b0)
        Dim load_reinfFlagALR1 As Single() = JsonDeserialize(Of Single())(load_reinfFlagALR)
        Dim load_reinfTypeALR1 As Single() = JsonDeserialize(Of Single())(load_reinfTypeALR)
        ' The arrays come back with NUMALR + 1 elements and element 0 kept from the input. With no
        ' loads counted, the inputs are returned as given.
        getPerpendicularLoadMy(load_value1, load_type1, b01, tf1, x1, load_reinfFlagALR1, load_reinfTypeALR1)
        Dim load_value2 = JsonSerialize(Of Single())(load_value1)
        Dim load_type2 = JsonSerialize(Of String())(load_type1)
        Dim b02 = JsonSerialize(Of Single())(b01)
        Dim tf2 = JsonSerialize(Of Single())(tf1)
        Dim x2 = JsonSerialize(Of Single())(x1)
        Dim load_reinfFlagALR2 = JsonSerialize(Of Single())(load_reinfFlagALR1)
        Dim load_reinfTypeALR2 = JsonSerialize(Of Single())(load_reinfTypeALR1)
        ' An upper bound of 6 gives seven slots, one per argument in call order.
        Dim result As String() = New String(6) {load_value2, load_type2, b02, tf2, x2, load_reinfFlagALR2, load_reinfTypeALR2}
        Return JsonSerialize(Of String())(result)
    End Function
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function getParallelLoadJson(load_value As String, load_type As String,
 b0 As String, tf As String, load_start As String, load_end As String,
 WidthLimitSlabEdge As String, load_reinfFlagALL As String, load_reinfTypeALL As String) As String
        Dim load_value1 As Single() = JsonDeserialize(Of Single())(load_value)
        Dim load_type1 As String()
        load_type1 = JsonDeserialize(Of String())(load_type)
        Dim b01 As Single()
        b01 = JsonDeserialize(Of Single())(b0)
        Dim tf1 As Single() = JsonDeserialize(Of Single())(tf)
        Dim load_start1 As Single() = JsonDeserialize(Of Single())(load_start)
        Dim load_end1 As Single() = JsonDeserialize(Of Single())(load_end)
        ' JSON "[]" gives an empty list, which getParallelLoadMy fills with column 13 from index 1.
        Dim WidthLimitSlabEdge1 As List(Of Single) = JsonDeserialize(Of List(Of Single))(WidthLimitSlabEdge)

        If WidthLimitSlabEdge1.Count = 0 Then
            WidthLimitSlabEdge1 = New List(Of Single)
        End If
        Dim load_reinfFlagALL1 As Single() = JsonDeserialize(Of Single())(load_reinfFlagALL)
        Dim load_reinfTypeALL1 As Single() = JsonDeserialize(Of Single())(load_reinfTypeALL)
        getParallelLoadMy(load_value1, load_type1, b01, tf1, load_start1, load_end1,
    WidthLimitSlabEdge1, load_reinfFlagALL1, load_reinfTypeALL1)

        Dim load_value2 = JsonSerialize(Of Single())(load_value1)
        Dim load_type2 = JsonSerialize(Of String())(load_type1)
        Dim b02 = JsonSerialize(Of Single())(b01)
        Dim tf2 = JsonSerialize(Of Single())(tf1)
        Dim load_start2 = JsonSerialize(Of Single())(load_start1)
        Dim load_end2 = JsonSerialize(Of Single())(load_end1)
        Dim WidthLimitSlabEdge2 = JsonSerialize(Of List(Of Single))(WidthLimitSlabEdge1)


        Dim load_reinfFlagALL2 = JsonSerialize(Of Single())(load_reinfFlagALL1)
        Dim load_reinfTypeALL2 = JsonSerialize(Of Single())(load_reinfTypeALL1)
        ' An upper bound of 8 gives nine slots, one per argument in call order.
        Dim result As String() = New String(8) {load_value2, load_type2, b02, tf2, load_start2,
    load_end2, WidthLimitSlabEdge2, load_reinfFlagALL2, load_reinfTypeALL2}
        Return JsonSerialize(Of String())(result)
    End Function

    ''' <summary>
    ''' Gets the perpendicular loads as Arrays
    ''' </summary>
    ''' <param name="load_value">Load Value</param>
    ''' <param name="load_type">Load Type S,L,C</param>
    ''' <param name="b0">Bearing Distance on both sides of load</param>
    ''' <param name="tf">Bearing Flange Thickness</param>
    ''' <param name="x">Point of loading</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function getPerpendicularLoad(ByRef load_value() As Single, ByRef load_type() As String, ByRef b0() As Single, _
                                         ByRef tf() As Single, ByRef x() As Single, ByRef load_reinfFlagALR() As Single, ByRef load_reinfTypeALR() As Single) As Boolean
        getPerpendicularLoadMy(load_value, load_type, b0, tf, x, load_reinfFlagALR, load_reinfTypeALR)
        Return True
    End Function
    Private Function getPerpendicularLoadMy(ByRef load_value() As Single, ByRef load_type() As String, ByRef b0() As Single, _
                                         ByRef tf() As Single, ByRef x() As Single,
     Optional ByRef load_reinfFlagALR() As Single = Nothing, Optional ByRef load_reinfTypeALR() As Single = Nothing) As Boolean
        Dim i%, n%
        ' NUMALR is updated only by analyse, so loads added since the last analyse are not
        ' returned.
        n = NUMALR
        For i = 1 To n
            ' Each array grows by one slot per row and slot 0 is never written. An omitted
            ' optional array arrives as Nothing and is created here.
            ReDim Preserve load_value(i), b0(i), tf(i), x(i), load_type(i)
            ReDim Preserve load_reinfFlagALR(i), load_reinfTypeALR(i)
            load_value(i) = lLoad.ALR(i, 1)
            b0(i) = lLoad.ALR(i, 2)
            tf(i) = lLoad.ALR(i, 3)
            x(i) = lLoad.ALR(i, 4)
            load_type(i) = lLoad.ALRt(i)
            ' addPerpendicularLoad does not write columns 14 and 15, so these return whatever
            ' lLoad.ALR already holds.
            load_reinfFlagALR(i) = lLoad.ALR(i, 14)
            load_reinfTypeALR(i) = lLoad.ALR(i, 15)
        Next
        Return True
    End Function


    ''' <summary>
    ''' Gets the parallel loads as Arrays
    ''' </summary>
    ''' <param name="load_value">Load Value</param>
    ''' <param name="load_type">Load Type S,L,C</param>
    ''' <param name="b0">Bearing Distance on both sides of load</param>
    ''' <param name="tf">Bearing Flange Thickness</param>
    ''' <param name="load_start">Start of Load</param>
    ''' <param name="load_end">End of Load</param>
    ''' <param name="WidthLimitSlabEdge">Width of Load</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function getParallelLoad(ByRef load_value() As Single, ByRef load_type() As String, ByRef b0() As Single, _
                                    ByRef tf() As Single, ByRef load_start() As Single, ByRef load_end() As Single, _
                                    Optional ByRef WidthLimitSlabEdge As System.Collections.Generic.List(Of Single) = Nothing) As Boolean
        getParallelLoadMy(load_value, load_type, b0, tf, load_start, load_end, WidthLimitSlabEdge)
        Return True
    End Function
    ''' <summary>
    ''' Gets the parallel loads as Arrays
    ''' </summary>
    ''' <param name="load_value">Load Value</param>
    ''' <param name="load_type">Load Type S,L,C</param>
    ''' <param name="b0">Bearing Distance on both sides of load</param>
    ''' <param name="tf">Bearing Flange Thickness</param>
    ''' <param name="load_start">Start of Load</param>
    ''' <param name="load_end">End of Load</param>
    ''' <param name="WidthLimitSlabEdge">Width of Load</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function getParallelLoad(ByRef load_value() As Single, ByRef load_type() As String, ByRef b0() As Single, _
                                    ByRef tf() As Single, ByRef load_start() As Single, ByRef load_end() As Single, _
                                    ByRef WidthLimitSlabEdge As System.Collections.Generic.List(Of Single), _
                                        ByRef load_reinfFlagALL() As Single, ByRef load_reinfTypeALL() As Single) As Boolean

        getParallelLoadMy(load_value, load_type, b0, tf, load_start, load_end, WidthLimitSlabEdge, load_reinfFlagALL, load_reinfTypeALL)
        Return True
    End Function

    Private Function getParallelLoadMy(ByRef load_value() As Single, ByRef load_type() As String, ByRef b0() As Single, _
                ByRef tf() As Single, ByRef load_start() As Single, ByRef load_end() As Single,
    Optional ByRef WidthLimitSlabEdge As System.Collections.Generic.List(Of Single) = Nothing,
     Optional ByRef load_reinfFlagALL() As Single = Nothing, Optional ByRef load_reinfTypeALL() As Single = Nothing) As Boolean
        Dim i%, n%
        ' NUMALL is updated only by analyse, so loads added since the last analyse are not
        ' returned.
        n = NUMALL
        For i = 1 To n
            ReDim Preserve load_value(i), b0(i), tf(i), load_start(i), load_end(i), load_type(i)
            ReDim Preserve load_reinfFlagALL(i), load_reinfTypeALL(i)

            load_value(i) = lLoad.all(i, 1)
            b0(i) = lLoad.all(i, 2)
            tf(i) = lLoad.all(i, 3)
            load_start(i) = lLoad.all(i, 4)
            load_end(i) = lLoad.all(i, 5)
            load_type(i) = lLoad.ALLt(i)
            ' A Nothing list skips the width column. Otherwise the list grows, as the arrays do,
            ' to hold an entry at index i.
            If Not IsNothing(WidthLimitSlabEdge) Then
                Do While WidthLimitSlabEdge.Count <= i : WidthLimitSlabEdge.Add(0) : Loop
                WidthLimitSlabEdge(i) = lLoad.all(i, 13)
            End If

            load_reinfFlagALL(i) = lLoad.all(i, 14)
            load_reinfTypeALL(i) = lLoad.all(i, 15)

        Next
        Return True
    End Function

    ''' <summary>
    ''' Adds a point load to the slab, spread as a distributed load over the given length.
    ''' </summary>
    ''' <param name="dead">Dead Load</param>
    ''' <param name="live">Live Load</param>
    ''' <param name="b0">Clear distance between beams in mm</param>
    ''' <param name="tf">Thickness of beam flange in mm</param>
    ''' <param name="location">Location of the centre of the load along the span</param>
    ''' <param name="length">length of the point load</param>
    ''' <param name="WidthLimitSlabEdge">Location of the edge of the slab load in mm</param>
    ''' <returns>True/False</returns>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function addPointLoad(ByVal dead As Single, ByVal live As Single, _
                                  ByVal b0 As Single, ByVal tf As Single, _
                                  ByVal location As Single, ByVal length As Single, Optional ByVal WidthLimitSlabEdge As Single = 99000) As Boolean
        On Error GoTo L0
        ClearErrorProps()
        lLoad.ALLt(index_all) = "S"
        Dim linX1, linx2, lenghtdif As Single
        ' The total load is spread as an intensity over the given length in mm. For example, dead
        ' 10 with length 500 gives 10 / (500 / 1000) = 20 per metre from location - 250 to
        ' location + 250.
        linX1 = (location - length / 2)
        linx2 = (location + length / 2)
        ' Abs gives a negative length the same intensity, but the stored start then lies beyond
        ' the stored end.
        lenghtdif = Math.Abs(linx2 - linX1)
        ' A zero length would divide by zero, so the load is stored as 0 instead and a zero-length
        ' point load contributes nothing.
        If lenghtdif = 0 Then
            dead = 0
        Else
            dead = dead / (lenghtdif / 1000)
        End If
        lLoad.all(index_all, 1) = dead
        lLoad.all(index_all, 2) = b0
        lLoad.all(index_all, 3) = tf
        lLoad.all(index_all, 4) = location - length / 2
        lLoad.all(index_all, 5) = location + length / 2
        lLoad.all(index_all, 13) = WidthLimitSlabEdge
        index_all = index_all + 1

        lLoad.ALLt(index_all) = "L"
        If lenghtdif = 0 Then
            live = 0
        Else
            live = live / (lenghtdif / 1000)
        End If
        lLoad.all(index_all, 1) = live
        lLoad.all(index_all, 2) = b0
        lLoad.all(index_all, 3) = tf
        lLoad.all(index_all, 4) = location - length / 2
        lLoad.all(index_all, 5) = location + length / 2
        lLoad.all(index_all, 13) = WidthLimitSlabEdge
        index_all = index_all + 1
        Return True
        Exit Function
L0:     'error handler
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Method: addPointLoad"

        Return False
    End Function


    ''' <summary>
    ''' Adds one row of fire data (ten values).
    ''' </summary>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function addFireData(ByVal Item1 As Single, ByVal Item2 As Single, ByVal Item3 As Single, _
            ByVal Item4 As Single, ByVal Item5 As Single, ByVal Item6 As Single, _
            ByVal Item7 As Single, ByVal Item8 As Single, ByVal Item9 As Single, _
            ByVal Item10 As Single) As Boolean
        On Error GoTo L0
        Dim index2, i, j As Long
        ClearErrorProps()
        lFireDataArrayCounter = lFireDataArrayCounter + 1
        index2 = lFireDataArrayCounter
        ' The flat array grows by ten slots per call and slot 0 is left unused. Row n occupies (n
        ' - 1) * 10 + 1 to n * 10; for example, row 2 uses 11 to 20.
        ReDim Preserve lFireDataArray((index2 * 10))
        index2 = (index2 - 1) * 10 + 1
        lFireDataArray(index2) = Item1
        lFireDataArray(index2 + 1) = Item2
        lFireDataArray(index2 + 2) = Item3
        lFireDataArray(index2 + 3) = Item4
        lFireDataArray(index2 + 4) = Item5
        lFireDataArray(index2 + 5) = Item6
        lFireDataArray(index2 + 6) = Item7
        lFireDataArray(index2 + 7) = Item8
        lFireDataArray(index2 + 8) = Item9
        lFireDataArray(index2 + 9) = Item10
        'put values in FireDataArray(index, 10)
        ReDim FireDataArray(lFireDataArrayCounter, 10)
        ' FireDataArray is rebuilt in full on every call, so its row count always equals
        ' lFireDataArrayCounter. Each value is stored multiplied by 10, while the flat array keeps
        ' the input as passed.
        i = 1
        For index2 = 1 To lFireDataArrayCounter
            For j = 1 To 10
                FireDataArray(index2, j) = lFireDataArray(i) * 10.0
                i = i + 1
            Next
        Next
        Return True
        Exit Function
L0:     'error handler
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Method: addFireData"
        Return False
    End Function

    ''' <summary>
    ''' Adds one row of fire fibre data
    ''' </summary>
    ''' <param name="Phi">Phi</param>
    ''' <param name="MomRes">MomRes</param>
    ''' <param name="Eav">Eav</param>
    ''' <param name="DeckForce">Deck Force</param>
    ''' <param name="DMom">DMom</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function addFireFibreData(ByVal Phi As Single, ByVal MomRes As Single, _
            ByVal Eav As Single, ByVal DeckForce As Single, ByVal DMom As Single) As Boolean
        On Error GoTo L0
        ClearErrorProps()
        FireDataCount = FireDataCount + 1
        ' The five arrays grow together by one 1-based slot per call, so they always share one
        ' length.
        ReDim Preserve modGLB.Phi(FireDataCount), modGLB.Mom_Res(FireDataCount), modGLB.eav(FireDataCount), modGLB.DeckForce(FireDataCount), modGLB.DMom(FireDataCount)
        modGLB.Phi(FireDataCount) = Phi
        modGLB.Mom_Res(FireDataCount) = MomRes
        modGLB.eav(FireDataCount) = Eav
        modGLB.DeckForce(FireDataCount) = DeckForce
        modGLB.DMom(FireDataCount) = DMom
        ' DataPts counts rows beyond the first; for example, three calls give 2.
        DataPts = FireDataCount - 1
        Return True
        Exit Function
L0:     'error handler
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Method: addFireFibreData"
        Return False
    End Function

    Private Sub ClearFireData()
        ' After this the arrays are Nothing and the counter is 0, so the next addFireData starts
        ' again at row 1.
        Erase lFireDataArray
        Erase FireDataArray
        lFireDataArrayCounter = 0
    End Sub


    Private Sub ClearFireFibreData()
        ' After this the fibre arrays are Nothing and both counts are 0, so the next
        ' addFireFibreData starts at row 1.
        Erase Phi
        Erase Mom_Res
        Erase eav
        Erase DeckForce
        Erase DMom
        FireDataCount = 0
        DataPts = 0
    End Sub

    ''' <summary>
    ''' Function to start the analysis
    ''' </summary>
    ''' <returns>True/False</returns> 
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function analyse() As Boolean
        Dim value As Boolean
        ' These run before SetGlobalsFromProps, so the replacement bar diameter and mesh type reach
        ' Bar.dia and Mesh.type in this run.
        calculateBarDia()
        calculateMesh()

        ' Single zeroes span2, Multiple makes span2 equal to span1, and DoubleOrContinuous leaves
        ' it as set. These writes go to the stored property before the copy is taken.
        Select Case spanType
            Case modGLB.SpanType_Index.Single
                span2 = 0
            Case modGLB.SpanType_Index.DoubleOrContinuous
                GoTo L0
            Case modGLB.SpanType_Index.Multiple
                span2 = span1
        End Select
L0:
        ' The copy must come before the fire comparison below, which reads Fire.prd and
        ' Fire.prdMax from it. Clearing afterwards also discards any error raised while copying.
        SetGlobalsFromProps()
        ClearErrorProps()

        ' Any value outside 0 to 5 matches no case and leaves curProject's locale and annex
        ' unchanged.
        Select Case iLocale
            Case 0 'en_locale.L06_other
                curProject.iLocale = en_locale.L06_other
                curProject.iNAD = en_EC_NADs.SD_EC_UK
            Case 1 'en_locale.L01_UK
                curProject.iLocale = en_locale.L01_UK
                curProject.iNAD = en_EC_NADs.SD_EC_UK
            Case 2 'en_locale.L02_NewZealand
                curProject.iLocale = en_locale.L02_NewZealand
                curProject.iNAD = en_EC_NADs.SD_EC_UK
            Case 3 'en_locale.L03_rest_of_the_world
                curProject.iLocale = en_locale.L03_rest_of_the_world
                curProject.iNAD = en_EC_NADs.SD_EC_UK
            Case 4 'en_locale.L04_Ireland
                curProject.iLocale = en_locale.L04_Ireland
                curProject.iNAD = en_EC_NADs.SD_EC_IE
            Case 5 'en_locale.L05_Netherlands
                curProject.iLocale = en_locale.L05_Netherlands
                curProject.iNAD = en_EC_NADs.SD_EC_NL
        End Select

        Dim lValue As String
        'calculate applicability of a fibre design
        If Fire.prd > Fire.prdMax Then
            ' Only a period strictly above the maximum disables fibre design; an equal value keeps
            ' it.
            Fibre.Flag = False
        Else
            Fibre.Flag = True
        End If

        ' The counters point at the next free row; for example, one addParallelLoad leaves
        ' index_all at 3, giving NUMALL 2.
        modGLB.NUMALR = index_alr - 1
        modGLB.NUMALL = index_all - 1
        lValue = "ALL"
        ' modANAL.Analyse sets value to True on failure, hence the negation.
        modANAL.Analyse(value, lValue)
        analyse = Not (value)
        If Not value Then
            AnalyseCalledFlag = True
        Else
            ' A failure clears every stage flag, so the graphics properties refuse reads until the
            ' analysis runs again successfully.
            AnalyseCalledFlag = False
            PrintCSCalledFlag = False
            PrintNSCalledFlag = False
            CalcGraphicsCalledFlag = False
        End If
    End Function

    ''' <summary>
    ''' Gets the version of the running program
    ''' </summary>
    ''' <returns>string containing the version number</returns>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function getVersion() As String
        ' The four parts of this assembly's file version are joined with dots as
        ' major.minor.build.private.
        Dim myEXEversion As String = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileBuildPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FilePrivatePart
        Return myEXEversion

    End Function

    ''' <summary>
    ''' Runs the construction stage analysis for printing. Returns True if no error occurred.
    ''' </summary>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function printCS() As Boolean
        ClearErrorProps()
        ' printCS copies the inputs itself, so it can run without a prior analyse.
        outputReset()
        SetGlobalsFromProps()
        Dim value As Boolean
        Dim lValue As String
        lValue = "CONS"
        modANAL.Analyse(value, lValue)
        ' Success is judged by the shared error code, not by the flag Analyse returns.
        If lError_Code = 0 Then
            PrintCSCalledFlag = True
            printCS = True
        Else
            AnalyseCalledFlag = False
            PrintCSCalledFlag = False
            PrintNSCalledFlag = False
            CalcGraphicsCalledFlag = False
            Return False
        End If
        'Global variables are not emptied here. if person uses program again then analysis will
        'be performed within a fresh reset global variables operation.
    End Function


    ''' <summary>
    ''' Runs the normal stage analysis for printing. Returns True if no error occurred.
    ''' </summary>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function printNS() As Boolean
        ClearErrorProps()
        Dim value As Boolean
        Dim lValue As String
        ' printNS does not call SetGlobalsFromProps. It runs on the globals from an earlier
        ' analyse or printCS, so property changes made since then are ignored.
        If Not GlobalVariablesWereSetFromInputPropertiesFlag Then
            GlobalVariablesWereSetFromInputPropertiesFlag = True
        End If
        lValue = "NORM"
        modANAL.Analyse(value, lValue)
        ' InitFlag is set whether or not the stage succeeds.
        InitFlag = True
        If lError_Code = 0 Then
            PrintNSCalledFlag = True
            Return True
        Else
            AnalyseCalledFlag = False
            PrintCSCalledFlag = False
            PrintNSCalledFlag = False
            CalcGraphicsCalledFlag = False
            Return False
        End If
        'Global variables are not emptied here. if person uses program again then analysis will
        'be performed within a fresh reset global variables operation.
    End Function

    Private Sub calculateBarDia()
        ' Once UserselectedCalulateMinBar is True it stays True on later calls, even after bar_dia
        ' has changed, because this method never clears it while it is set.
        If bar_dia = 1 Or UserselectedCalulateMinBar = True Then
            UserselectedCalulateMinBar = True
        Else
            UserselectedCalulateMinBar = False
        End If

        If bar_dia = 1 Then
            ' The 1 is replaced, so the next copy hands 6 to Bar.dia.
            bar_dia = 6
        End If
    End Sub

    Private Sub calculateMesh()
        ' Once UserselectedCalulateMinMesh is True it stays True on later calls, because this
        ' method never clears it while it is set.
        If mesh_type = "" Or UserselectedCalulateMinMesh = True Then
            UserselectedCalulateMinMesh = True
        Else
            UserselectedCalulateMinMesh = False
        End If

        If mesh_type = "" Then
            mesh_type = "A142"
        End If
    End Sub

    Public Property ns_pv() As Single
        Get
            ns_pv = NS.pv_Renamed
        End Get
        Friend Set(ByVal Value As Single)
            NS.pv_Renamed = Value
        End Set
    End Property

    Private Sub ClearErrorProps()
        ' These are the shared modGLB fields, so this also wipes errors raised through any other
        ' instance.
        lError_Code = 0
        lError_Message = ""
        lError_Source = ""
    End Sub


    ''' <summary>
    ''' Calculates the Slab Graphics Values so that the class properties can be read from one definition rather than calculating from slab properties multiple times for each plot point.
    ''' </summary>
    ''' <param name="NumberOfPoints">The number of points required in the output graphics arrays DefT(i), tM(i), tV(i) and Position(i).</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function CalcGraphics(ByVal NumberOfPoints As Integer) As Boolean
        Dim interpolation, m1y, mp1y As Double
        ' The flags and nPoints are saved so that a re-analysis at a different point count can be
        ' reversed afterwards.
        Dim AnalyseCalledFlagMem As Boolean = AnalyseCalledFlag
        Dim PrintCSCalledFlagMem As Boolean = PrintCSCalledFlag
        Dim PrintNSCalledFlagMem As Boolean = PrintNSCalledFlag
        Dim nPointsMem As Integer = modGLB.nPoints
        Dim ReAnalyse As Boolean
        Dim ReAnalyseFlag As Boolean = False

        Select Case curProject.icode
            Case modGLB.design_code.OriginalPRISAVIA

                Dim i As Integer
                Dim k3 As Integer
                Dim L1, beam_L_mm, beam_EI_mm, a, deflection_ro As Single
                i = NumberOfPoints
                ' With 51 points, the NS arrays are read directly at 1 to 51 and must hold those
                ' entries. Any other count is interpolated.
                If i = 51 Then
                    ReDim tMa(i), tVa(i), Positiona(i), DefTa(i)
                    Dim deflections_mm(i) As Single
                    Dim deflection_due_deck_force_mm(i) As Single
                    Dim deflection_ro_mm(i) As Double

                    L1 = Slab.clearSpan
                    beam_L_mm = Slab.Leff

                    ' This divisor makes the profile equal 1 at midspan. For example, with L = 4
                    ' and a = 2, deflection_ro = 80 / 24 * 1e9 ≈ 3.333e9 and beam_EI_mm = 4 *
                    ' 4000^3 / 76.8 ≈ 3.333e9. The ratio is unit-free as long as a and L share
                    ' units.
                    beam_EI_mm = 1 / 76.8 * beam_L_mm * (beam_L_mm * 1000) ^ 3
                    For k3 = 1 To i
                        'deflection_ro (in mm)
                        a = NS.xi(k3)
                        ' This is the shape (L^3 a - 2 L a^3 + a^4) / 24, which is zero at both
                        ' supports. Scaled by the divisor above, it gives NS.defpr at midspan.
                        deflection_ro = -1 / 24 * (2.0 * beam_L_mm * a ^ 3 - a ^ 4 - beam_L_mm ^ 3 * a) * 1000000000
                        deflection_ro_mm(k3) = deflection_ro / beam_EI_mm * NS.defpr
                    Next k3

                    For k3 = 1 To i
                        ' Points are evenly spaced, the first at 0 and the last at beam_L_mm; for
                        ' example, 51 points are L / 50 apart.
                        Positiona(k3) = beam_L_mm / (i - 1) * (k3 - 1)
                        DefTa(k3) = NS.defii(k3) + NS.defAi(k3) + deflection_ro_mm(k3)
                        tMa(k3) = -NS.Mi(k3)
                        tVa(k3) = NS.Vi(k3)
                    Next k3

                    ' With no parallel or perpendicular loads, closed forms for a uniform load
                    ' replace the curves. Moment reaches -Va * L / 4 at midspan, shear runs from
                    ' Va to -Va, and deflection peaks at defpr + def + defA.
                    If modGLB.NUMALL = 0 And modGLB.NUMALR = 0 Then
                        beam_EI_mm = 1 / 76.8 * beam_L_mm * (beam_L_mm * 1000) ^ 3
                        For k3 = 1 To i
                            a = beam_L_mm / (i - 1) * (k3 - 1)
                            'moment and shear force per unit length
                            tMa(k3) = NS.Va / beam_L_mm * a ^ 2 - NS.Va * a
                            tVa(k3) = (1 - 2 * a / beam_L_mm) * NS.Va
                            deflection_ro = -1 / 24 * (2 * beam_L_mm * a ^ 3 - a ^ 4 - beam_L_mm ^ 3 * a) * 1000000000
                            DefTa(k3) = deflection_ro / beam_EI_mm * (NS.defpr + NS.def + NS.defA)
                        Next k3
                    End If
                Else
                    'Using a different number of points: interpolate the analysis results
                    Dim BeSelf As New lorvaraEurocodeSupportCalcs.lorvara_cls_utils
                    ReDim tMa(i), tVa(i), Positiona(i), DefTa(i)
                    Dim deflections_mm(i) As Single
                    Dim deflection_due_deck_force_mm(i) As Single
                    Dim deflection_ro_mm(i) As Double
                    Dim dx As Double
                    Dim k As Integer

                    L1 = Slab.clearSpan
                    beam_L_mm = Slab.Leff
                    dx = Slab.Leff / (NumberOfPoints - 1)
                    Dim xi(i) As Double
                    xi(0) = 0
                    For k = 0 To NumberOfPoints - 1
                        If k > 0 Then xi(k) = xi(k - 1) + dx
                    Next

                    beam_EI_mm = 1 / 76.8 * beam_L_mm * (beam_L_mm * 1000) ^ 3
                    For k3 = 1 To i
                        'deflection_ro (in mm)
                        a = xi(k3 - 1)
                        deflection_ro = -1 / 24 * (2.0 * beam_L_mm * a ^ 3 - a ^ 4 - beam_L_mm ^ 3 * a) * 1000000000
                        deflection_ro_mm(k3) = deflection_ro / beam_EI_mm * NS.defpr
                    Next k3

                    tMa(0) = 0
                    tVa(0) = 0
                    For k3 = 1 To i
                        ' Positions match the 51-point case: even steps from 0 to beam_L_mm.
                        Positiona(k3) = beam_L_mm / (i - 1) * (k3 - 1)

                        'get deflection due to deck force
                        BeSelf.SimpleInterpolation(xi(k3 - 1), NS.xi, NS.defii, interpolation)
                        BeSelf.SimpleInterpolation(xi(k3 - 1), NS.xi, NS.defAi, m1y)
                        interpolation = interpolation + m1y
                        interpolation = interpolation + deflection_ro_mm(k3)
                        DefTa(k3) = interpolation
                        interpolation = 0
                        BeSelf.SimpleInterpolation(xi(k3 - 1), NS.xi, NS.Mi, interpolation)
                        tMa(k3) = -interpolation
                        BeSelf.SimpleInterpolation(xi(k3 - 1), NS.xi, NS.Vi, interpolation)
                        tVa(k3) = interpolation
                    Next

                    If modGLB.NUMALL = 0 And modGLB.NUMALR = 0 Then
                        beam_EI_mm = 1 / 76.8 * beam_L_mm * (beam_L_mm * 1000) ^ 3
                        For k3 = 1 To i
                            a = beam_L_mm / (i - 1) * (k3 - 1)
                            'moment and shear force per unit length
                            tMa(k3) = NS.Va / beam_L_mm * a ^ 2 - NS.Va * a
                            tVa(k3) = (1 - 2 * a / beam_L_mm) * NS.Va
                            deflection_ro = -1 / 24 * (2 * beam_L_mm * a ^ 3 - a ^ 4 - beam_L_mm ^ 3 * a) * 1000000000
                            DefTa(k3) = deflection_ro / beam_EI_mm * (NS.defpr + NS.def + NS.defA)
                        Next k3
                    End If
                End If

                ' The error handler is installed only here, so failures in the array work above do
                ' not reach L30.
                On Error GoTo L30
                CalcGraphicsCalledFlag = False
                ClearErrorProps()
                If NumberOfPoints <= 0 Then
                    lError_Code = &H800407D6
                    lError_Message = "NumberOfPoints value should be greater than 0."
                    lError_Source = "Method: CalcGraphics"
                    Return False
                End If
                ' The analysis is re-run when the point count differs from the one last analysed,
                ' or when analyse has not succeeded.
                If nPointsMem <> NumberOfPoints Then
                    ReAnalyseFlag = True
                Else
                    If Not AnalyseCalledFlagMem Then
                        ReAnalyseFlag = True
                    End If
                End If

                If ReAnalyseFlag Then
                    InitFlag = True
                    ' nPoints must be set before analyse so that the re-run produces results at
                    ' the requested count.
                    modGLB.nPoints = NumberOfPoints
                    ReAnalyse = analyse()
                    If ReAnalyse = False Then Return False
                End If

            ' This branch never sets ReAnalyseFlag. It reads rslt_pim and NS as they stand, so a
            ' successful analysis must already exist.
            Case modGLB.design_code.EC2_2004
                ' The points span Slab.Leff in equal steps; for example, Leff 3000 with 31 points
                ' gives dx 100.
                Dim dx As Double = Slab.Leff / (NumberOfPoints - 1)
                Dim xi_mm As Double() = Nothing
                ReDim xi_mm(NumberOfPoints - 1)
                ' The load-case-1 centroid positions are used for load case 2 as well. Both result
                ' sets must therefore list elements at the same positions, in the same order and
                ' with the same count.
                Dim n_el As Integer = rslt_pim.slab_res1_uls_lc1.element_centroid_from_origin.Count
                Dim MbY_kNm_m As Object() = Nothing
                Dim VY_kN_m As Object() = Nothing
                Dim MdY_kNm_m As Object() = Nothing
                Dim VbY_kN_m As Object() = Nothing
                Dim xiy As Object() = Nothing
                Dim xiy_src As Object() = Nothing
                ReDim MbY_kNm_m(n_el - 1)
                ReDim VY_kN_m(n_el - 1)
                ReDim MdY_kNm_m(n_el - 1)
                ReDim VbY_kN_m(n_el - 1)
                ReDim xiy(n_el - 1)
                ReDim xiy_src(n_el - 1)
                rslt_pim.slab_res1_uls_lc1.M_des.CopyTo(MbY_kNm_m)
                rslt_pim.slab_res1_uls_lc1.V_des.CopyTo(VY_kN_m)
                rslt_pim.slab_res2_uls_lc2.M_des.CopyTo(MdY_kNm_m)
                rslt_pim.slab_res2_uls_lc2.V_des.CopyTo(VbY_kN_m)

                Dim MplRd1 As Object() = New Object(n_el - 1) {}
                Dim MplRd2 As Object() = New Object(n_el - 1) {}
                rslt_pim.slab_res1_uls_lc1.M_plRd.CopyTo(MplRd1)
                rslt_pim.slab_res2_uls_lc2.M_plRd.CopyTo(MplRd2)

                rslt_pim.slab_res1_uls_lc1.element_centroid_from_origin.CopyTo(xiy_src)

                Dim k As Integer
                For k = 0 To xiy_src.Length - 1
                    xiy(k) = xiy_src(k)
                Next

                'Convert these results into a graph for display
                Dim BeSelf As New lorvaraEurocodeSupportCalcs.lorvara_cls_utils

                ReDim tMa(NumberOfPoints - 1), tVa(NumberOfPoints - 1)
                ReDim tMPlRda(NumberOfPoints - 1)

                'define the x vectors
                xi_mm(0) = 0
                For k = 0 To NumberOfPoints - 1
                    If k > 0 Then xi_mm(k) = xi_mm(k - 1) + dx
                Next

                For k = 0 To NumberOfPoints - 1
                    ' Moment and resistance come from load case 2 only when NS.Map equals
                    ' NS.Map2_EC. Shear chooses separately on NS.Va, so the two curves can come
                    ' from different load cases.
                    If NS.Map = NS.Map2_EC Then
                        BeSelf.SimpleInterpolation(xi_mm(k), xiy, MdY_kNm_m, m1y)
                        BeSelf.SimpleInterpolation(xi_mm(k), xiy, MplRd2, mp1y)
                    Else
                        BeSelf.SimpleInterpolation(xi_mm(k), xiy, MbY_kNm_m, m1y)
                        BeSelf.SimpleInterpolation(xi_mm(k), xiy, MplRd1, mp1y)
                    End If
                    ' Both values are negated, which keeps tM and tMplRd in the same sign.
                    tMa(k) = -m1y
                    tMPlRda(k) = -mp1y

                    If k < NumberOfPoints Then
                        If NS.Va = NS.Va2_EC Then
                            BeSelf.SimpleInterpolation(xi_mm(k), xiy, VbY_kN_m, m1y)
                        Else
                            BeSelf.SimpleInterpolation(xi_mm(k), xiy, VY_kN_m, m1y)
                        End If
                        tVa(k) = m1y
                    End If
                Next

                'Need to combine the addition of all deflection factors
                n_el = rslt_pim.slab_res3_sls_deflection_imposed_occupancy_partitions.element_centroid_from_origin.Count
                Dim xdi As Object() = Nothing
                ReDim xdi(n_el - 1)
                rslt_pim.slab_res3_sls_deflection_imposed_occupancy_partitions.element_centroid_from_origin.CopyTo(xdi)
                ReDim DefTa(NumberOfPoints - 1)

                Dim iy_m0 As Object() = New Object(n_el - 1) {}
                Dim iy_m_0 As Object() = New Object(n_el - 1) {}
                Dim iy As Object() = New Object(n_el - 1) {}

                ' NS.defii sets the loop length. The arrays are sized from the SLS centroid count,
                ' so NS.defii must not be longer than that, and NS.defAi and NS.defPropRem must be
                ' at least as long as NS.defii.
                For k = 0 To NS.defii.Length - 1
                    iy_m0(k) = NS.defii(k)
                    iy_m_0(k) = NS.defAi(k)
                    iy(k) = NS.defPropRem(k)
                Next

                'Add all imparted deflection
                Dim y As Object() = New Object(iy_m0.Length - 1) {}
                For k = 0 To iy_m0.Length - 1
                    y(k) = iy_m0(k) + iy_m_0(k) + iy(k)
                Next

                ReDim DefTa(NumberOfPoints - 1)
                For k = 0 To NumberOfPoints - 1
                    BeSelf.SimpleInterpolation(xi_mm(k), xdi, y, m1y)
                    ' The summed value is scaled by 1000; for example, 0.012 becomes 12. The DefT
                    ' getter then negates it.
                    DefTa(k) = m1y * 1000
                Next

                Dim xdi_copy As Object() = New Object(xdi.Length - 1) {}
                For k = 0 To xdi.Length - 1
                    xdi_copy(k) = xdi(k)
                Next

                ReDim Positiona(NumberOfPoints - 1)
                Dim position_x As Double
                position_x = 0
                For k = 0 To NumberOfPoints - 1
                    ' Interpolating the centroid positions against themselves returns the request
                    ' point wherever it lies between the first and last centroid.
                    BeSelf.SimpleInterpolation(xi_mm(k), xdi, xdi_copy, position_x)
                    Positiona(k) = position_x
                Next

        End Select

        NumberOfGraphicsPoints = NumberOfPoints
        ' After a re-analysis at the requested count, nPoints is restored and each stage that had
        ' run before is run again, so the global results match the earlier count. The graphics
        ' arrays built above are not rebuilt here.
        If ReAnalyseFlag And (AnalyseCalledFlagMem Or PrintCSCalledFlagMem Or PrintNSCalledFlagMem) Then
            modGLB.nPoints = nPointsMem
            InitFlag = True
            If AnalyseCalledFlagMem Then
                ReAnalyse = analyse()
                If Not ReAnalyse Then Return False
            End If
            If PrintCSCalledFlagMem Then
                ReAnalyse = printCS()
                If Not ReAnalyse Then Return False
            End If
            If PrintNSCalledFlagMem Then
                ReAnalyse = printNS()
                If Not ReAnalyse Then Return False
            End If
        End If
        ' The flag is set only after any restoring stages have succeeded.
        CalcGraphicsCalledFlag = True
        Return True
' L30 follows Return True, so it is reached only through the error jump.
L30:    'error handler
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Method: CalcGraphics"
        Return False
    End Function

    'private property to set global variables from the project variable. This is used to convert
    'class properties to global variables that the code will run from.
    Private Sub SetGlobalsFromProps()

        'input variables
        modGLB.typeofdeck = CType(ltypeofdeck, typeofdeck_index)

        'PRISAVIA
        modGLB.conType = lconType
        ' This copy is the single point where stored property values reach modGLB. analyse and
        ' printCS call it; printNS does not.
        modGLB.FBond_Lim = lFbond_Lim
        modGLB.pdlim = lpdlim
        modGLB.SpanType = CType(lspanType, spanType_index)
        modGLB.SPAN = lspan
        modGLB.SPAN1 = lspan1
        modGLB.SPAN2 = lspan2
        modGLB.propWidth = lpropWidth
        modGLB.SupWidth = lsupwidth
        modGLB.curVersion = CType(lcurVersion, curVersion_index)


        ' Main runs after the span, type and version globals are set and before the deck, slab,
        ' fire, load and factor values below. Anything it reads from those still holds their
        ' previous contents.
        Main()

        Bar.A = lbar_a
        Bar.Apm = lbar_apm
        Bar.dia = lbar_dia
        Bar.py = lbar_py
        Bar.yr = lbar_yr

        'Set Deck (include properties belonging to the class of deck)
        modGLB.Vdove = lVdove
        Deck.Ap = ldeck_ap
        Deck.Ape = ldeck_ape
        Deck.Em = ldeck_Em
        Deck.h = ldeck_h
        Deck.Ix = ldeck_Ix
        Deck.Kr = ldeck_Kr
        Deck.Mr = ldeck_Mr
        Deck.EIhog_k = ldeck_EIhog_k
        Deck.EIhog_m = ldeck_EIhog_m
        Deck.MrN = ldeck_MrN
        Deck.MrP = ldeck_MrP
        Deck.Prop = ldeck_Prop
        Deck.Pw = ldeck_Pw
        Deck.PwEnd = ldeck_PwEnd
        ' The setter stores an Integer, which is copied across unchanged.
        Deck.LongShearMeth = ldeck_longShearMeth
        Deck.BendingWebCrushingMethod = ldeck_BendingWebCrushingMethod
        Deck.py = ldeck_py
        Deck.pyR = ldeck_pyR
        Deck.pyFireMax = ldeck_pyFireMax

        'special check to identify if the analysis is based on a permanent formwork calculation
        AnOptions.PermanentFormwork = ldeck_shutter
        'special check to identify if the CS calculation is simply supported
        AnOptions.SimplySupportedCS = ldeck_simplySupported
        Deck.st = ldeck_st
        Deck.t = ldeck_t
        Deck.tau = ldeck_tauuRD
        Deck.tn = ldeck_tn
        Deck.wcr = ldeck_wcr
        Deck.wt = ldeck_wt
        Deck.wtr = ldeck_wtr
        Deck.yp = ldeck_yp
        Deck.PNA = ldeck_PNA
        Deck.bearingW = ldeck_bearingW
        Deck.intRadius = ldeck_intRadius
        Deck.MfRd = ldeck_MfRd
        Deck.MplRd = ldeck_MplRd
        Deck.FibreDataRefYield = ldeck_FibreDataRefYield
        Deck.Ixh = ldeck_Ixh
        Deck.WCC = ldeck_WCC

        Deck.MP_lowerlimit = ldeck_MP_lowerlimit
        Deck.Interaction_limit = ldeck_Interaction_limit
        Deck.RP_factor = ldeck_RP_factor
        Deck.MrNResidual = ldeck_MrNResidual
        Deck.deck_volume = ldeck_volume

        'Set Slab
        CS.plastic_hinge_at_support = cs_plastic_hinge_at_support
        Slab.alpha = lslab_alpha
        Slab.class_Renamed = lslab_class
        Slab.fck = lslab_fck
        Slab.fcu = lslab_fcu
        Slab.h = lslab_h
        Slab.hs = lslab_hs
        ' The setter has already limited the value to 0 or 1, so the cast receives a defined
        ' value.
        Slab.reinfType = CType(lslab_reinfType, reinforcement_type)
        Slab.rhoD = lslab_rhoD
        Slab.RhoS = lslab_RhoS
        Slab.rhoW = lslab_rhoW
        Slab.type = lslab_type

        'Set Fire
        Fire.Meth = lfire_Meth
        Fire.prd = lfire_prd
        Fire.prdMax = lfire_prdmax
        Fire.Pro = lfire_Pro

        Mesh.A = lmesh_A
        Mesh.cover = lmesh_cover
        Mesh.py = lmesh_py
        Mesh.type = lmesh_type
        Mesh.layer = lmesh_layer

        Stud.dia = lstud_dia
        Stud.No = lstud_no
        Stud.Use = lstud_use

        'Set lLoad
        lLoad.ilo = llLoad_ilo
        lLoad.ilp = llLoad_ilp
        lLoad.scs = llLoad_scs
        lLoad.sfi = llLoad_sfi
        lLoad.NFL = llLoad_NFL
        lLoad.cdL = llLoad_cdL
        lLoad.idL = llLoad_idL
        lLoad.tdL = llLoad_tdL
        lLoad.cdLA = llLoad_cdLA
        lLoad.idLA = llLoad_idLA
        lLoad.tdLA = llLoad_tdLA
        lLoad.cdLnP = llLoad_cdLnP
        lLoad.cdLAnP = llLoad_cdLAnP

        'Set LOCAL WORKING UKpsf
        UKpsf.dead = lpsf_dead
        UKpsf.Fire = lpsf_FIRE
        UKpsf.live = lpsf_live
        UKpsf.sdead = lpsf_sdead

        'Set LOCAL WORKING Europsf
        Europsf.gamg = lEuropsf_gamma_G
        Europsf.gamq = lEuropsf_gamma_Q
        Europsf.gamm0 = lEuropsf_gamma_M0
        Europsf.gamm1 = lEuropsf_gamma_M1
        Europsf.gamc = lEuropsf_gamma_C
        Europsf.gams = lEuropsf_gamma_S
        Europsf.gamma_VS = lEuropsf_gamma_VS
        Europsf.xi = lEuropsf_xi
        Europsf.psi0 = lEuropsf_psi0
        Europsf.psi1 = lEuropsf_psi1
        Europsf.psi2 = lEuropsf_psi2

        'set cs specific variable
        CS.VS = lCS_VS
        'Set Call_Modify_MRCurve
        Call_Modify_MRCurve = lRun_ModifyMRCurve

        'Set iem_flag
        AnOptions.IEMflag = liem_flag
        'these prescribe the general code to be run.
        curProject.icode = CType(lcurProject_icode, design_code)

    End Sub
End Class
End Namespace
