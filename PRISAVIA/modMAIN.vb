' Sets shared startup state: data array sizes, the executable's version text, cleared save and
' status flags, and the data folder path.
Option Strict Off
Option Explicit On

Imports MB.Tools

Public Module modMAIN

    Public Sub Main()
        On Error Resume Next

        ' ReDim to 20 gives 21 slots (indices 0 to 20) and discards earlier contents.
        ReDim Europsfdata(20)
        ReDim ConcreteData(20)
        ' Str adds a leading space to non-negative numbers, so major 2, minor 5 gives " 2. 5".
        Ver = Str(FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart) & "." & Str(FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart)
        IssueDate = "NOT ISSUED"
        DataSaveD = False
        AnFlag = False
        InFlag = False
        Dim Burial As Single
        Dim LLoadBHT As Single
        Dim N As Single
        MyAppPath = My.Application.Info.DirectoryPath
        envfile = MyAppPath & "\Data\"
        iStarting = True
        ' Divisions fall between points, so 11 points give 10 divisions.
        nDiv = nPoints - 1
        curProject.version = curVersion
        Exit Sub
errorhandler:
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Sub: Main Module: Main.vb"
        Reset()

    End Sub
End Module
