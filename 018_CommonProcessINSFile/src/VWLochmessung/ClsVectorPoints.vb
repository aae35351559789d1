' Provides a collection of ClsVectorPoint that writes its points as PCDLRN vector-point commands.
' The points go either directly behind a given command or into a named group placed after a CSV
' feature's last command. Initialize must run before WriteAllHitsToPCD, because it supplies
' CSVFeature, cmds and PCDGroupName. Add wraps plain VectorPoints, and Reverse builds a copy with
' flipped normals. ClsVectorPointsAlign adds four untyped slots for alignment hits.
Namespace VWLochmessung
Public Class ClsVectorPoints
    Inherits ObjectModel.Collection(Of ClsVectorPoint)


    Private Const ConstClassName As String = "ClsVectorPoints"

    Private _WinkelArray As Double()
    ''' <summary>
    ''' Shared between Initialize and WriteAllHitsToPCD. WriteAllHitsToPCD overwrites it with the
    ''' feature's last command, then with the current command.
    ''' </summary>
    Private cmd As PCDLRN.Command
    Public cmds As PCDLRN.Commands
    Public CSVFeature As ProcessINSFile.ClsCSVFeature

    Public PCDGroupName As String
    Public WStartGroup As Common.PCDWrapper.ClsCommandWrapper
    ''' <summary>
    ''' Each ID is the prefix, an underscore and the list index, for example "VP_0" and "VP_1".
    ''' IndexOf returns the first match, so a point added twice gets its first index both times.
    ''' Returns the incoming cmd.
    ''' </summary>
    Public Function SchreibeAlleVectorPunkte(ByRef cmd As PCDLRN.Command, ByVal sVectorPunkeID As String) As PCDLRN.Command
        Dim ret As PCDLRN.Command = cmd
        For Each point In Me
            point.SchreibeVektorpunkt(cmd, sVectorPunkeID & "_" & IndexOf(point))
        Next
        Return ret
    End Function
    Protected Overrides Sub InsertItem(index As Integer, item As ClsVectorPoint)
        MyBase.InsertItem(index, item)
    End Sub
    Public Overloads Sub Add(item As Common.Math.SOLLETIX.VectorPoint)
        ' An existing ClsVectorPoint is stored as is. Any other VectorPoint is wrapped by the
        ' constructor, which copies its point and vector and keeps a reference to the original.
        Dim p As ClsVectorPoint = TryCast(item, ClsVectorPoint)
        If p Is Nothing Then p = New ClsVectorPoint(item)
        MyBase.Add(p)
    End Sub


    Public Property WinkelArray As Double()
        Get
            Return _WinkelArray
        End Get
        Set(value As Double())
            _WinkelArray = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return String.Format(Globalization.CultureInfo.CurrentCulture, "{0} ({1})", MyBase.ToString, Count)
    End Function

    ''' <summary>
    ''' Returns a new list and leaves this one unchanged. MemberwiseClone shares the Point and the
    ''' other references, and only Vector is replaced; for example, normal (0,0,1) becomes (0,0,-1).
    ''' The new list shares the same WinkelArray array.
    ''' </summary>
    Public Function Reverse() As VWLochmessung.ClsVectorPoints
        Dim ret As New VWLochmessung.ClsVectorPoints With {.WinkelArray = _WinkelArray}
        For Each vp As ClsVectorPoint In Me
            Dim newvp As ClsVectorPoint = vp.Clone
            newvp.Vector = New Common.Math.SOLLETIX.Vektor3(-vp.Vector.I, -vp.Vector.J, -vp.Vector.K)
            ret.Add(newvp)
        Next
        Return ret
    End Function

#Region "SchreibeHitsAlsVektorpunkt"
    ''' <summary>
    ''' Writes each point under its own ID. Returns the incoming cmd even when an error was shown in
    ''' the message box.
    ''' </summary>
    Friend Function SchreibeHitsAlsVektorpunkt(ByVal cmd As PCDLRN.Command) As PCDLRN.Command
        Dim ret As PCDLRN.Command = cmd
        Dim MethodenName As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWHits", "SchreibeHitsAlsVektorpunkt")
        Try
            If cmd Is Nothing Then Throw New Exception("cmd Is Nothing")
            cmd.Parent.InsertionPointAfter(cmd)

            For Each vp In Me
                vp.SchreibeVektorpunkt(cmd, vp.ID)
            Next

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, MethodenName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
        Return ret
    End Function
#End Region


    ''' <summary>
    ''' Returns True only when the group is written, filled and closed without an exception.
    ''' </summary>
    Friend Function WriteAllHitsToPCD() As Boolean
        WriteAllHitsToPCD = False
        Dim MethodenName As String = String.Format("{0} - {1}", ConstClassName, "WriteAllHitsToPCD")
        Try
            cmd = CSVFeature.Cmds.LastCommand
            If cmd Is Nothing Then Throw New Exception("cmd Is Nothing")
            cmds.InsertionPointAfter(cmd)
            ' Creates the named group behind the feature's last command.
            ProcessINSFile.ClsSchreibeGruppe.SchreibeGruppe(cmd, PCDGroupName)

            ' Moves the cursor behind the start-group command so the points are placed inside the
            ' group.
            ProcessINSFile.ClsSchreibeGruppe.wStartGroup.Uid.FindCommandAndPositionCursorBehindIt()
            WStartGroup = ProcessINSFile.ClsSchreibeGruppe.wStartGroup
            cmd = cmds.CurrentCommand

            For Each vp In Me
                vp.SchreibeVektorpunkt(cmd, vp.ID)
            Next


            'mit EndGroup abschließen
            cmd = WStartGroup.Uid.Group.CloseGroupAndPositionCursonBehindEndGroupCommand

            WriteAllHitsToPCD = True
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, MethodenName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Builds the group name from the display name and feature ID; for example, "Loch" and "12"
    ''' give "Loch_12".
    ''' </summary>
    Friend Sub Initialize(ByVal _CSVFeature As ProcessINSFile.ClsCSVFeature, ByVal _DisplayName As String)
        CSVFeature = _CSVFeature
        PCDGroupName = String.Format("{0}_{1}", _DisplayName, _CSVFeature.ID)

        ' When the feature has no command list, cmds and cmd keep their previous values.
        If CSVFeature.Cmds IsNot Nothing Then
            cmds = _CSVFeature.Cmds
            cmd = cmds.LastCommand
        End If
    End Sub
End Class

''' <summary>
''' Only stores four alignment hits as Object. No logic in the shown code reads or checks them.
''' </summary>
Public Class ClsVectorPointsAlign
    Inherits ClsVectorPoints

    Private _Hit1ForLine, _Hit2ForLine, _Hit3InMiddleOfSmallSide, _Hit4InMiddleOfSmallSide As Object


    Public Property Hit1ForLine As Object
        Get
            Return _Hit1ForLine
        End Get
        Set(value As Object)
            _Hit1ForLine = value
        End Set
    End Property


    Public Property Hit2ForLine As Object
        Get
            Return _Hit2ForLine
        End Get
        Set(value As Object)
            _Hit2ForLine = value
        End Set
    End Property

    Public Property Hit3InMiddleOfSmallSide As Object
        Get
            Return _Hit3InMiddleOfSmallSide
        End Get
        Set(value As Object)
            _Hit3InMiddleOfSmallSide = value
        End Set
    End Property

    Public Property Hit4InMiddleOfSmallSide As Object
        Get
            Return _Hit4InMiddleOfSmallSide
        End Get
        Set(value As Object)
            _Hit4InMiddleOfSmallSide = value
        End Set
    End Property
End Class

End Namespace
