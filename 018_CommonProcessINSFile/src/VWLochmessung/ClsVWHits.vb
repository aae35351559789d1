' Holds an ordered list of measurement hits for one CSV feature and writes them, together with the
' constructed features that depend on them, into the open PCDLRN part program. A constructor or
' Initialize binds the list to its ClsCSVFeature, which supplies the command list, the CAD
' geometry and the feature Id used in group and feature IDs. The write methods all follow the same
' pattern: add an opening and a closing command, remember both through ClsUID, then return the
' cursor behind the opening one and insert one command per hit between them. Center and Plane
' supply the nominal geometry for the plane and circle features. The relay commands at the end let
' a view write or delete the hit group that carries SHitsId as its ID.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows

Imports Common.CommonDeclarations
Imports Common.Helper.nRelayCommand
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.Math.SOLLETIX
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.Resources

Imports PCDLRN

Imports Point = Common.Math.SOLLETIX.Point

Namespace VWLochmessung

''' <summary>
''' - Beim Schreiben werden zu allen Hits Circle und Plane Datenbausteine angelegt und aufgerufen, damit die Collision Detection Box funktioniert. Als Durchmesser des Circles wird DVar1 übergeben.
''' </summary>
Public Class ClsVWHits : Inherits List(Of ClsVWHit)
    Implements ICloneable

#Region "Fields & Properties"
    ''' <summary>
    ''' Used as the prefix of the caption in every error message box of this class.
    ''' </summary>
    Private Const ConstClassName As String = NameOf(ClsVWHits)
    Dim ReadOnly MP As ClsMP
    Dim ReadOnly IsFlipped As Boolean  ' Die Richtung der Planedetecttion

    ''' <summary>
    ''' Working cursor command shared by the constructors, Initialize and WriteAllHitsToPCD; each of
    ''' these resets it from cmds before using it.
    ''' </summary>
    Dim cmd As Command
    Public cmds As Commands

    ''' <summary>
    ''' Built as "&lt;prefix&gt;_&lt;feature Id&gt;", so two hit lists of the same feature get
    ''' distinct group names only if their prefixes differ.
    ''' </summary>
    Public PCDGroupName As String

    ''' <summary>
    ''' Nach "WriteAllHitsToPCD" mit der StartGroup des PCD Ablaufes initialisiert.
    ''' </summary>
    Public WStartGroup As ClsCommandWrapper
    ''' <summary>
    ''' Must be set before any write method, Center or FindPointWithMaxDistanceToCenter is used,
    ''' because they all read geometry and commands from it.
    ''' </summary>
    Public CSVFeature As ClsCSVFeature

    Public Property Plane As Plane
    Public Property SHitsId As String
    ''' <summary>
    ''' Looks the resource up again on every access and returns Nothing if "AppLocalize" is missing
    ''' or is not a LocalizeCSV.
    ''' </summary>
    Public Shared ReadOnly Property Localize As LocalizeCSV
        Get
            Dim _Localize As LocalizeCSV = TryCast(System.Windows.Application.Current.TryFindResource("AppLocalize"), LocalizeCSV)
            Return _Localize
        End Get
    End Property


    ''' <summary>
    ''' Builds a new list on every call, holding the hit IDs in list order.
    ''' </summary>
    Public ReadOnly Property HitsList As List(Of String)
        Get
            Return (From X As ClsVWHit In Me Select X.ID).ToList
        End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Center As Point
    ''' <summary>
    ''' The getter computes a value only while none is stored: the line through CSVFeature.Center
    ''' along the CAD feature vector is intersected with the surface plane at measuring depth. The
    ''' first constructor and the setter store a value directly, so that intersection is then
    ''' skipped.
    ''' </summary>
    Public Property Center As Point
        Get
            If _Center Is Nothing Then
                Dim L1 As New Math.SOLLETIX.Line(CSVFeature.Center, CSVFeature.MathAttibutesMTA.FeatureVektorCAD)
                _Center = Math.SOLLETIX.Structures.Point3.IntersectLinePlane(L1, CSVFeature.Hitpattern.VWLochMessung.SurfPlaneAtMeasureDepth)
            End If
            Return _Center
        End Get
        Set(value As Point)
            _Center = value
        End Set
    End Property

    ''' <summary>
    ''' Throws a NullReferenceException when Plane was never set, as happens after the parameterless
    ''' and the list constructors.
    ''' </summary>
    Public ReadOnly Property Vektor As Vektor3
        Get
            Return Plane.Vector
        End Get
    End Property

    ''' <summary>
    ''' Arithmetic mean of the hits' VP points, which differs from Center, the nominal intersection
    ''' point. Example: hits at (0,0,0), (2,0,0), (2,2,0) and (0,2,0) give (1,1,0). An empty list
    ''' divides 0 by 0 in Double and yields NaN coordinates; on any other exception a message box
    ''' appears and Nothing is returned.
    ''' </summary>
    Public ReadOnly Property Mittelpunkt As Point
        Get
            Dim _Mittelpunkt As Point
            Dim ConstFunktionsName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, NameOf(Mittelpunkt))
            Try
                Dim SumOfX As Double
                Dim SumOfY As Double
                Dim SumOfZ As Double
                For Each nHit As ClsVWHit In Me
                    SumOfX += nHit.VP.Point.X
                    SumOfY += nHit.VP.Point.Y
                    SumOfZ += nHit.VP.Point.Z
                Next
                SumOfX = SumOfX / Me.Count
                SumOfY = SumOfY / Me.Count
                SumOfZ = SumOfZ / Me.Count
                _Mittelpunkt = New Point(SumOfX, SumOfY, SumOfZ)
            Catch ex As Exception
                MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return _Mittelpunkt
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Shows the base type name followed by the hit count in parentheses, for example "<type
        ' name> (4)" for four hits.
        Return String.Format(CultureInfo.CurrentCulture, "{0} ({1})", MyBase.ToString, Me.Count)
    End Function

#End Region '### --- Properties


    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stores the measuring plane and derives Center from the CAD feature centre and vector; the
    ''' hit list itself starts empty. Example: SHitsId "HITS_01" and feature Id "F12" give the group
    ''' name "HITS_01_F12".
    ''' </summary>
    Public Sub New(ByVal _CSVFeature As ClsCSVFeature, ByVal _Plane As Plane, ByVal _sHitsID As String)
        Dim ConstFunktionsName As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")
        Try
            Me.Plane = _Plane
            Me.SHitsId = _sHitsID
            Me.CSVFeature = _CSVFeature
            Me.PCDGroupName = $"{SHitsId}_{CSVFeature.Id}"
            Me.cmds = CSVFeature.Cmds
            Me.cmd = Me.cmds.LastCommand

            Dim P1 As Point = CSVFeature.MathAttibutesMTA.FeatureCenterCAD
            Dim V1 As Vektor3 = CSVFeature.MathAttibutesMTA.FeatureVektorCAD
            Dim L1 As New Math.SOLLETIX.Line(P1, V1)
            ' Presetting Center here means the getter's fallback intersection with the surface
            ' plane is never used for this instance.
            Me.Center = L1.Intersect(Me.Plane)

        Catch ex As Exception
            ' After an error the object stays partly initialized, with only the fields assigned
            ' before the failing step.
            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' 1.1.2
    ''' </summary>
    ''' <param name="_VWHitList">Die gleichen Punkte des Hits, nur anderes Interface (List)</param>
    ''' <param name="_sHitsID">"{CSVFeatureID}_HITS_XX"</param>
    Public Sub New(ByVal _VWHitList As List(Of ClsVWHit), ByVal _CSVFeature As ClsCSVFeature, ByVal _sHitsID As String)
        ' Plane is not set here, so Vektor and EbeneInSollRichtungPlane need it assigned before
        ' they are used.
        Dim ConstFunktionsName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Sub New(1)")
        Try
            Me.SHitsId = _sHitsID
            Me.CSVFeature = _CSVFeature
            Me.PCDGroupName = $"{SHitsId}_{CSVFeature.Id}"
            Me.cmds = CSVFeature.Cmds
            Me.cmd = Me.cmds.LastCommand

            ' The hit objects themselves are added, not copies, and their Id is changed in place,
            ' so the caller's list sees the new IDs too.
            For Each nHit As ClsVWHit In _VWHitList
                ' The suffix is the 1-based position. Example: two hits with Id "F12" become
                ' "F12_1" and "F12_2". If one object appears twice, IndexOf returns its first
                ' position for both.
                Dim i As Integer = _VWHitList.IndexOf(nHit) + 1
                nHit.Id &= "_" & i
                Me.Add(nHit)
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' <list type="bullet">
    ''' <item>Durchläuft die Liste und zählt die IDs nach unten durch.</item>
    ''' <item>Die Punkte müssen permantent durchgezählt werden. Wenn im Feld neue Punkte hinzukommen gleiten alle Punkte nach unten weg, von der Sonde gesehen.</item>
    ''' </list>
    ''' </summary>
    Public Function WriteAllHitsToPCD() As Boolean
        Dim Ergebnis As Boolean = True ' Nur nach erfolgreichem Test auf True setzen.
        ' Taking the last command each time places the new group at the end of the program,
        ' whatever cursor was left by earlier calls.
        cmd = cmds.LastCommand
        ClsSchreibeGruppe.SchreibeGruppe(cmd, PCDGroupName)
        ' SchreibeGruppe leaves its start group in the shared ClsSchreibeGruppe.wStartGroup, so it
        ' must be read right after that call, before another group is written.
        ClsSchreibeGruppe.wStartGroup.Uid.FindCommandAndPositionCursorBehindIt()
        Me.WStartGroup = ClsSchreibeGruppe.wStartGroup

        ' After repositioning, the current command is the start group, so each vector point is
        ' inserted inside the group.
        cmd = cmds.CurrentCommand
        For Each nHit As ClsVWHit In Me
            nHit.SchreibeVectorpunkt(cmd)
        Next

        ' Closing the group moves the cursor behind the end group, so whatever is written next
        ' lands outside this group.
        WStartGroup.Uid.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()

        Return Ergebnis
    End Function

    ''' <summary>
    ''' Erzeugt TELRILIN_Hit_XX ID's, nachdem die Sortierung schon erfolgt ist.
    ''' </summary>
    ''' <param name="_HitIndex">Die Anzahl der Hits in der Ebene und Loch-Richtungsgruppen 
    ''' <item>Die Hitpattern können passieren</item>
    ''' <item>Mehrfach aufgerufen werden, vor allem, wen es das VWL Merkmal gibt, dann passieren sie mehrfach die Routine</item>
    ''' </param>
    Public Function CreateTELRILINHitId(ByVal CSVFeature As ClsCSVFeature, ByVal _HitIndex As Integer) As Boolean
        ' Overwrites every hit Id with "<feature Id>_<number>", where the number is formatted with
        ' at least two digits ("00"). It returns True only if the loop finished without an
        ' exception.
        Dim Ergebnis As Boolean = False
        Dim ConstFunktionsName As String = $"{ConstClassName} - {NameOf(CreateTELRILINHitId)}"
        Try
            Dim HitIndex As Integer = 0
            For Each nHit As ClsVWHit In Me
                Dim n As Integer = Me.IndexOf(nHit)
                ' The number sums the loop counter, the list position and the offset _HitIndex
                ' passed in by the caller.
                Dim HitPaternIndex As Integer = HitIndex + n + _HitIndex ' Beim zweiten Hitpattern / TELRILIN kommt noch die Anzahl der Hits des 1ten Hitpatterns dazu.
                nHit.Id = $"{CSVFeature.Id}_{HitPaternIndex:00}"
                HitIndex += 1
            Next
            Ergebnis = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return Ergebnis
    End Function

    ''' <summary>
    ''' Bestimmt den Punkt mit dem größten Abstand zum CSV Feature Mittelpunkt
    ''' </summary>
    ''' <returns>Den Index des gesuchten Punktes</returns>
    Public Function FindPointWithMaxDistanceToCenter() As Integer
        ' Stays -1 for an empty list, when every distance is 0, or when an exception occurs.
        Dim Ergebnis As Integer = -1
        Dim ConstFunktionsName As String = $"{ConstClassName} - {NameOf(FindPointWithMaxDistanceToCenter)}"
        Try
            Dim CenterCAD As Point = CSVFeature.MathAttibutesMTA.FeatureCenterCAD
            Dim MaxPointDistance As Double = 0
            Dim MaxPointDistanceIndex As Integer = -1
            For Each nHit In Me
                ' Each hit is projected onto the nominal hole-direction line before measuring, so
                ' only the offset along the hole axis counts. Example: projected offsets of 1.5
                ' and 3 from the CAD centre select index 1.
                Dim tmpPointDistance As Double = (nHit.Point.ProjectToLine(CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD) - CenterCAD).Lenght
                ' The strict comparison keeps the first hit when several share the largest
                ' distance.
                If tmpPointDistance > MaxPointDistance Then
                    MaxPointDistance = tmpPointDistance
                    MaxPointDistanceIndex = Me.IndexOf(nHit)
                End If
            Next
            Ergebnis = MaxPointDistanceIndex
        Catch ex As Exception
            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return Ergebnis
    End Function


    Function VerifyPlaneHitsDirection() As Boolean
        Dim Ergebnis As Boolean = False
        Dim ConstFunktionsName As String = $"{ConstClassName} - {NameOf(VerifyPlaneHitsDirection)}"
        Ergebnis = True
        Return Ergebnis
    End Function

#Region "LineScanning"


    ''' <summary>
    ''' Die PCD bereits geschriebene LineScanningHits werden in den Bibliothekshit durchgereicht CADIntersectHit.
    ''' </summary>
    ''' <remarks>Die LineScanningHits müssen auf den Punkten in Loch-Richtung liegen.</remarks>
    Function PierceHitsOnCAD(ByVal sHitsID As String) As ClsVWHits
        ' New list without Plane or Center; only SHitsId and CSVFeature are copied over.
        Dim Ergebnis As New ClsVWHits
        Dim ConstFunktionsName As String = $"{ConstClassName} - {NameOf(PierceHitsOnCAD)}"
        Try
            Ergebnis.SHitsId = sHitsID
            Ergebnis.CSVFeature = Me.CSVFeature

            For Each nHit As ClsVWHit In Me
                ' The clone is shifted and intersected, so the hits of this list keep their
                ' original points.
                Dim nClone As ClsVWHit = nHit.Clone

                Dim HitIndex As Integer = IndexOf(nHit) + 1
                ' Numbering follows the position in this list, so hits dropped for missing
                ' intersections leave gaps in the IDs, for example _1 and _3.
                Dim HitID As String = $"{sHitsID}_{HitIndex}"

                ' Moves the start point twice the material thickness along the hit vector before
                ' intersecting with the CAD model. Example: DThick 1.5 shifts the point by 3 units
                ' along the vector.
                nClone.Point += 2 * Me.CSVFeature.DThick * nClone.Vector
                Dim pL2CHit As ClsVWHit = nClone.CADIntersectLine(Me.CSVFeature.Cmds.Parent.CadModel, HitID)
                ' Hits without a CAD intersection are skipped, so the result can hold fewer hits
                ' than this list.
                If pL2CHit IsNot Nothing Then
                    Ergebnis.Add(pL2CHit)
                End If
            Next
            Return Ergebnis


        Catch ex As Exception
            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        ' Reached only after an exception, returning the hits collected so far.
        Return Ergebnis
    End Function

    ''' <summary>
    ''' Die Hits werden als Vektorpunkte geschrieben.
    ''' </summary>
    ''' <returns>Command</returns>
    Function SchreibeHitsAlsVektorpunkt(ByRef Cmd As Command) As Command
        ' The incoming command is returned unchanged; the call only inserts the hits behind it.
        Dim Ergebnis As Command = Cmd
        Dim ConstFunktionsName As String = $"{ConstClassName} - {NameOf(SchreibeHitsAlsVektorpunkt)}"
        Try
            ' A missing command is reported through the message box below, and Nothing is
            ' returned.
            If Cmd Is Nothing Then Throw New Exception("cmd Is Nothing")

            Cmd.Parent.InsertionPointAfter(Cmd)

            For Each nHit As ClsVWHit In Me
                nHit.SchreibeVectorpunkt(Cmd)
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return Ergebnis
    End Function

#End Region '### Linescanning

#Region "Lochmessung"

    ''' <summary>
    ''' Needs at least four hits: hits 0 and 1 define the best-fit line, and hits 2 and 3 are
    ''' written after it. With fewer hits the Item access throws, a message box appears and False is
    ''' returned.
    ''' </summary>
    Function SchreibeLineAlignmentOrientation(ByVal sID As String) As Boolean
        Dim Ergebnis As Boolean = False

        Dim ConstFunktionsName As String = $"{ConstClassName} - {NameOf(SchreibeLineAlignmentOrientation)}"
        Try
            If CSVFeature.Cmds Is Nothing Then Return False

            ' The local Cmd is passed ByRef to Schreibe_CONST_BF_LINE, which replaces it with the
            ' new line command, so hits 2 and 3 are written behind the line.
            Dim Cmd As Command = CSVFeature.Cmds.CurrentCommand

            Me.Item(0).SchreibeVectorpunkt(Cmd)
            Me.Item(1).SchreibeVectorpunkt(Cmd)

            ' The line references the first two points by ID, so they must be written before the
            ' line is constructed.
            Dim sRefArr(1) As String : With Me
                sRefArr(0) = .Item(0).ID
                sRefArr(1) = .Item(1).ID
            End With

            Schreibe_CONST_BF_LINE(Cmd, sID, sRefArr)
            Me.Item(2).SchreibeVectorpunkt(Cmd)
            Me.Item(3).SchreibeVectorpunkt(Cmd)

            Ergebnis = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return Ergebnis
    End Function


    ''' <summary>
    ''' Schreibt ein Alignment. Mit dem Einheitsvektor der Soll-Lochrichtung und dem Ekementpuntk.
    ''' Dieses Alignment dient als Koordinatensystem für die Datenbausteine EbeneInLochrichtung_... und EbeneInRichtung_...
    ''' </summary>
    ''' <returns>nach erfolgreicher Ausführung den ID-String des Alignments.</returns>
    Function EbeneInSollLochrichtung(ByRef cmd As Command, Optional InPoint As Point = Nothing) As String
        ' Returns the alignment's ID, or an empty string when cmd is Nothing or an error occurs.
        ' Because cmd is ByRef, the caller's cursor command is replaced by the new alignment
        ' command, but only when one is actually created.
        Dim Ergebnis As String = String.Empty
        Try
            If cmd Is Nothing Then Return String.Empty

            Dim cmds As Commands = cmd.Parent
            Dim EbeneInRichtung_FeatID As String = $"{NameOf(EbeneInSollLochrichtung)}_{Me.CSVFeature.Id}"
            ' An existing feature with this ID is reused, so repeated calls for the same feature
            ' add no second alignment.
            If cmds.Item(EbeneInRichtung_FeatID) IsNot Nothing Then
                Return EbeneInRichtung_FeatID
            End If

            cmds.InsertionPointAfter(cmd) : Dim AlignCmd As Command = cmds.CurrentAlignment.AlignmentCommand

            ' Point and vector are converted into the local coordinates valid at cmd, because
            ' PutData below passes them without an alignment ID. The unflipped vector is used, so
            ' IsFlipped plays no part here.
            Dim VertexInAlignment As Point = CSVFeature.Point.ToLocalCoordinates(cmd)
            Dim VektorInAlignment As Vektor3 = CSVFeature.UnflippedVector.ToLocalCoordinates(cmd)
            ' An explicit point replaces the feature point as origin, while the direction stays
            ' the feature vector.
            If InPoint IsNot Nothing Then VertexInAlignment = InPoint.ToLocalCoordinates(cmd)


            cmd = cmds.Add(CType(597, OBTYPE), True) : cmd.Marked = True

            With cmd.FeatureCommand
                .PutData(VektorInAlignment.ToPCDPointData, CType(1, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", 0)
                .PutData(VertexInAlignment.ToPCDPointData, CType(0, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", 0)

                .Evaluate(CType(3, EVALUATION_TYPES))

                ' The ID equals the lookup key tested above; this is what lets later calls find
                ' and reuse the alignment.
                .ID = $"{NameOf(EbeneInSollLochrichtung)}_{Me.CSVFeature.Id}"
            End With
            cmd.SetToggleString(2, CType(63, ENUM_FIELD_TYPES), 0)
            cmd.SetToggleString(1, CType(64, ENUM_FIELD_TYPES), 0)
            cmd.SetToggleString(1, CType(39, ENUM_FIELD_TYPES), 0)

            cmd.ReDraw()
            ' Taken from the command itself, so it returns the ID as stored by PCDLRN.
            Ergebnis = cmd.ID

        Catch ex As Exception
            Dim ConstFunktionsName As String = $"{ConstClassName} - {NameOf(EbeneInSollLochrichtung)}"
            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return Ergebnis
    End Function


    ''' <summary>
    ''' Eine der Meßebenen des Kreises wird als Bezugsystem eingesetzt. 
    ''' </summary>
    ''' <returns>Ein Alignment in der CSVFeature.cmds, das als Bezugselement der Meßebene,
    ''' - des Circles,
    ''' - der Punkte
    ''' gilt.</returns>
    Function EbeneInSollRichtungPlane(ByRef cmd As Command) As String
        ' Does the same as EbeneInSollLochrichtung but takes origin and direction from Plane, and
        ' stores the result under "EbeneInSollRichtungEbene_<feature Id>". Needs Plane to be set;
        ' otherwise the exception shows a message box and an empty string is returned.
        Dim Ergebnis As String = String.Empty
        Try
            If cmd Is Nothing Then Return String.Empty

            Dim cmds As Commands = cmd.Parent
            Dim EbeneInRichtung_FeatID As String = $"EbeneInSollRichtungEbene_{Me.CSVFeature.Id}"
            ' An alignment already written for this feature is reused instead of being added
            ' again.
            If cmds.Item(EbeneInRichtung_FeatID) IsNot Nothing Then
                Return EbeneInRichtung_FeatID
            End If

            cmds.InsertionPointAfter(cmd) : Dim AlignCmd As Command = cmds.CurrentAlignment.AlignmentCommand

            ' Both values are converted into the local system at cmd, because PutData below passes
            ' no alignment ID.
            Dim VertexInAlignment As Point = Me.Plane.Point.ToLocalCoordinates(cmd)
            Dim VektorInAlignment As Vektor3 = Me.Plane.Vector.ToLocalCoordinates(cmd)


            cmd = cmds.Add(CType(597, OBTYPE), True) : cmd.Marked = True

            With cmd.FeatureCommand
                .PutData(VektorInAlignment.ToPCDPointData, CType(1, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", 0)
                .PutData(VertexInAlignment.ToPCDPointData, CType(0, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", 0)

                .Evaluate(CType(3, EVALUATION_TYPES))
                .ID = EbeneInRichtung_FeatID
            End With
            cmd.SetToggleString(2, CType(63, ENUM_FIELD_TYPES), 0)
            cmd.SetToggleString(1, CType(64, ENUM_FIELD_TYPES), 0)
            cmd.SetToggleString(1, CType(39, ENUM_FIELD_TYPES), 0)

            cmd.ReDraw()

            Ergebnis = cmd.ID

        Catch ex As Exception
            Dim ConstFunktionsName As String = $"{ConstClassName} - {NameOf(EbeneInSollRichtungPlane)}"
            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return Ergebnis
    End Function

    ''' <summary>
    ''' Für alle Hits des Circlemodels wird gleichzeitig ein PL-Feature geschrieben.
    ''' </summary>
    Function SchreibeMeasPlane(ByVal sFeatureID As String) As Boolean
        ' Returns True only after the plane has been written and evaluated; a missing command list
        ' returns False without a message.
        Dim Ergebnis As Boolean = False

        Dim ConstFunktionsName As String = $"{ConstClassName} - {NameOf(SchreibeMeasPlane)}"
        Try
            If CSVFeature.Cmds Is Nothing Then Return False

            Dim cmd As Command = CSVFeature.Cmds.CurrentCommand
            Dim oCmds As Commands = CType(cmd, ICommand).Parent
            oCmds.InsertionPointAfter(cmd)

            ' cmd is passed ByRef, so the opening command below is inserted behind the alignment
            ' whenever a new one is created.
            EbeneInSollRichtungPlane(cmd)

            cmd = oCmds.Add(CType(207, OBTYPE), True) 'owner insertiopoint
            oCmds.InsertionPointAfter(cmd) : cmd.Marked = True ' not owner; startgroupinsertionpoint
            ' The UIDs let the start and end commands be found again after the hits have been
            ' inserted between them.
            Dim uidStartGroup As New ClsUID(cmd)

            cmd = oCmds.Add(CType(213, OBTYPE), True) 'owner insertiopoint
            oCmds.InsertionPointAfter(cmd) : cmd.Marked = True ' not owner; startgroupinsertionpoint
            Dim uidPlane As New ClsUID(cmd)

            ' Moves the cursor back behind the opening command so that the hits land between it
            ' and the closing command.
            cmd = uidStartGroup.FindCommandAndPositionCursorBehindIt

            For Each nHit As ClsVWHit In Me
                ' The insertion point is set before and after each Add, so every hit follows the
                ' previous one and the hit order is kept.
                oCmds.InsertionPointAfter(cmd)
                cmd = oCmds.Add(CType(104, OBTYPE), True)
                oCmds.InsertionPointAfter(cmd)
                cmd.Marked = True

                With cmd.FeatureCommand
                    .PutData(nHit.Vector.ToPCDPointData, CType(1, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", 0)
                    .PutData(nHit.Point.ToPCDPointData, CType(0, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", 0)
                End With
            Next

            ' Returns to the opening command to fill in its nominal data after all hits exist.
            cmd = uidStartGroup.FindCommandAndPositionCursorBehindIt
            cmd.ReDraw()

            With cmd.FeatureCommand
                ' The nominal vector and centre are passed with the current alignment's ID, unlike
                ' the hits above, which are passed with an empty one.
                .PutData(Me.Plane.Vector.ToPCDPointData, CType(1, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), oCmds.CurrentAlignment.ID, 0)
                ' Reads the Center property, which is computed from the surface plane on first use
                ' if no value was stored.
                .PutData(Me.Center.ToPCDPointData, CType(0, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), oCmds.CurrentAlignment.ID, 0)

                .ID = sFeatureID
                cmd.FeatureCommand.Evaluate(CType(3, EVALUATION_TYPES))
            End With

            cmd.ReDraw()

            ' Leaves the PCDLRN cursor behind the closing command, so later writes follow the
            ' whole block.
            cmd = uidPlane.FindCommandAndPositionCursorBehindIt


            Ergebnis = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return Ergebnis
    End Function

    ''' <summary>
    ''' Für VWL wird kein Vektor-, sondern ein Circlemodel geschrieben, das den erwarteten Loch-Index, -Durchmesser, -Mittelpunkt enthält.
    ''' </summary>
    Function SchreibeMeasCircke(ByVal sFeatureID As String) As Boolean
        ' Returns True only after the whole circle has been written and the prehit/retract values
        ' restored; a missing command list returns False without a message.
        Dim Ergebnis As Boolean = False
        Dim ConstFunktionsName As String = $"{ConstClassName} - {NameOf(SchreibeMeasCircke)}"
        Try
            If CSVFeature.Cmds Is Nothing Then Return False

            Dim cmd As Command = CSVFeature.Cmds.CurrentCommand
            Dim cmds As Commands = CType(cmd, ICommand).Parent
            cmds.InsertionPointAfter(cmd)
            ' Retract Position vor dem MeasCircle ermitteln
            CSVFeature.Schreibe.PrehitRetract.ResetPrehitAndRetractToMaxValues(cmd)

            ' The hole-direction alignment must exist first: its ID is written into the circle,
            ' and its vector is used for the circle direction.
            Dim EbeneInSollLochrichtung_ID As String = EbeneInSollLochrichtung(cmd, Nothing)

            Dim EbeneInSollLochrichtungCmd As Command = cmds.Item(EbeneInSollLochrichtung_ID)
            Dim uidEbeneInSollLochrichtungCmd As New ClsUID(EbeneInSollLochrichtungCmd)
            ' The vector is converted to CAD coordinates here and back into local coordinates at
            ' the circle command below, so it matches the alignment active there.
            Dim VektorCAD As Vektor3 = Math.SOLLETIX.Structures.Vektor3.GetVektorInCADCoordinates(EbeneInSollLochrichtungCmd)


            cmd = cmds.Add(CType(202, OBTYPE), True) ' Q200 Messkreis
            cmds.InsertionPointAfter(cmd) ' positioniert den Einfügecursor hinter den letzten Befehl
            cmd.Marked = True
            ' Stored as UID because the command object moves as the hits are inserted after it.
            Dim uidCSVMeasCircleCommand As New ClsUID(cmd)

            cmd = cmds.Add(CType(213, OBTYPE), True)
            cmds.InsertionPointAfter(cmd)
            cmd.Marked = True
            Dim uidEndGroup As New ClsUID(cmd)

            cmd = uidCSVMeasCircleCommand.FindCommandAndPositionCursorBehindIt

            cmd.SetToggleString(1, CType(66, ENUM_FIELD_TYPES), 0) ' Wird später als Nest-Alignment gebraucht.
            ' Links the circle to the alignment created above, by ID.
            cmd.PutText(EbeneInSollLochrichtung_ID, CType(2, ENUM_FIELD_TYPES), 0)

            cmd.SetToggleString(1, CType(39, ENUM_FIELD_TYPES), 0)
            cmd.SetToggleString(2, CType(40, ENUM_FIELD_TYPES), 0) ' Q15 Winkelschritt bei Kreismessung
            cmd.SetToggleString(1, CType(51, ENUM_FIELD_TYPES), 0) ' Q18 messen am Umfang

            ' Each hit is inserted directly after the previous one, between the circle command and
            ' the closing command.
            For Each nHit As ClsVWHit In Me
                cmds.InsertionPointAfter(cmd)
                cmd = cmds.Add(CType(104, OBTYPE), True)
                cmds.InsertionPointAfter(cmd)
                cmd.Marked = True

                With cmd.FeatureCommand
                    .PutData(nHit.Vector.ToPCDPointData, CType(1, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", 0)
                    .PutData(nHit.Point.ToPCDPointData, CType(0, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", 0)
                End With
            Next

            cmd = uidCSVMeasCircleCommand.FindCommandAndPositionCursorBehindIt
            cmd.ReDraw()

            With cmd.FeatureCommand
                ' Only the X component carries the value; Y and Z are zero.
                Dim ptDurchmesser As New Point(CSVFeature.DVar1, 0, 0)

                .PutData(ptDurchmesser.ToPCDPointData, CType(6, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), cmds.CurrentAlignment.ID, 0)
                .PutData(VektorCAD.ToLocalCoordinates(cmd).ToPCDPointData, CType(1, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), cmds.CurrentAlignment.ID, 0)
                .PutData(Me.Center.ToLocalCoordinates(cmd).ToPCDPointData, CType(0, FDATA_TYPES), CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), cmds.CurrentAlignment.ID, 0)
                .ID = sFeatureID
            End With
            cmd.SetToggleString(1, CType(66, ENUM_FIELD_TYPES), 0)
            cmd.FeatureCommand.Evaluate(CType(3, EVALUATION_TYPES))
            cmd.ReDraw()

            ' Computing from the closing command evaluates the finished block before prehit and
            ' retract are restored.
            cmd = uidEndGroup.FindCommandAndPositionCursorBehindIt
            cmd.Compute()
            ' Retract Position vor dem MeasCircle wieder herstellen.
            CSVFeature.Schreibe.PrehitRetract.SetPrehitAndRetractToPreviousValues(cmd)
            Ergebnis = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return Ergebnis
    End Function

    ''' <summary>
    ''' Creates one constructed line that references the given point IDs and returns it. Because Cmd
    ''' is ByRef, the caller's command becomes the new line even if a later step fails; on failure
    ''' the return value is Nothing.
    ''' </summary>
    Function Schreibe_CONST_BF_LINE(ByRef Cmd As Command, ByVal sProjPointID As String, ByVal sRefArr() As String) As Command
        Dim Ergebnis As Command = Nothing
        Dim ConstFunktionsName As String = $"{ConstClassName} - {NameOf(Schreibe_CONST_BF_LINE)}"
        Try
            Dim oCmds As Commands = Cmd.Parent
            oCmds.InsertionPointAfter(Cmd)

            Cmd = oCmds.Add(CType(541, OBTYPE), True)
            ' The ID given in sProjPointID is written into the text field at index 0.
            Cmd.PutText(sProjPointID, CType(2, ENUM_FIELD_TYPES), 0)
            Cmd.Marked = True

            Dim iCount As Integer = sRefArr.Length
            ' Reference IDs go into indices 1 to n, not 0 to n-1. Example: two references fill
            ' indices 1 and 2 from sRefArr(0) and sRefArr(1).
            For i As Integer = 1 To iCount
                Dim sRefPointsID As String = sRefArr(i - 1)
                Cmd.PutText(sRefPointsID, CType(3, ENUM_FIELD_TYPES), i)
            Next

            Cmd.SetToggleString(1, CType(39, ENUM_FIELD_TYPES), 0)
            Cmd.SetToggleString(2, CType(50, ENUM_FIELD_TYPES), 0)
            Cmd.SetToggleString(2, CType(131, ENUM_FIELD_TYPES), 0)
            Cmd.SetToggleString(1, CType(794, ENUM_FIELD_TYPES), 0)
            Cmd.FeatureCommand.Evaluate(CType(3, EVALUATION_TYPES))

            ' Moving the insertion point behind the line makes the next command follow it.
            oCmds.InsertionPointAfter(Cmd)
            Cmd.ReDraw()

            Ergebnis = Cmd
        Catch ex As Exception
            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return Ergebnis
    End Function

    ''' <summary>
    ''' <list type="number">
    ''' <item>Erzeugt alle Punkte</item>
    ''' </list>
    ''' </summary>
    Function SchreibeAlleHits(ByVal Cmd As Command) As Command
        ' Inserts an opening and a closing command just after the "<feature Id>_SK" command and
        ' writes a generic point and a generic line for each hit between them. It returns the
        ' closing command, or Nothing when Cmd is Nothing or an error occurs.
        Dim Ergebnis As Command = Nothing
        Dim ConstFunktionsName As String = $"{ConstClassName} - {NameOf(SchreibeAlleHits)}"
        Try
            If Cmd Is Nothing Then Return Nothing

            Dim uidStartGr As New ClsUID(Cmd)

            Dim oCmds As Commands = Cmd.Parent
            oCmds.InsertionPointAfter(Cmd)

            Dim uidHitPts As New ClsUID
            Dim uidHitEndG As New ClsUID

            ' The position depends on this marker command, not on the Cmd passed in; if the marker
            ' is missing, an error message is shown.
            Dim cMark As Command = oCmds.Item($"{Me.CSVFeature.Id}_SK")
            If cMark Is Nothing Then
                Throw New Exception($"{Me.CSVFeature.Id}_SK not found")
            End If
            cMark.Prev()
            oCmds.InsertionPointAfter(cMark)

            Dim cHP As Command = oCmds.Add(CType(752, OBTYPE), True)
            uidHitPts = New ClsUID(cHP)

            Dim cHEG As Command = oCmds.Add(CType(753, OBTYPE), True)
            uidHitEndG = New ClsUID(cHEG)

            ' The opening command gets the same "<SHitsId>_<feature Id>" form as PCDGroupName in
            ' the first constructor.
            cHP.ID = $"{Me.SHitsId}_{Me.CSVFeature.Id}"

            Cmd = uidHitPts.FindCommandAndPositionCursorBehindIt
            ' For each hit, the point is written before its line.
            For Each nHit As ClsVWHit In Me
                nHit.SchreibeGenericPunkt(Cmd)
                nHit.SchreibeGenericLine(Cmd)

            Next

            Cmd = uidHitPts.FindCommandAndPositionCursorBehindIt
            ' The flag is set on the opening command only after all hits are inserted.
            Cmd.SetToggleString(1, CType(136, ENUM_FIELD_TYPES), 0)

            Cmd = uidHitEndG.FindCommandAndPositionCursorBehindIt
            Ergebnis = Cmd
        Catch ex As Exception
            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return Ergebnis
    End Function


#End Region '### --- Lochmessung


    Function Clone() As Object Implements ICloneable.Clone
        Dim Ergebnis As Object = Nothing
        Dim ConstFunktionsName As String = $"{ConstClassName} - {NameOf(Clone)}"
        Try
            ' Only the hits are cloned; CSVFeature, Plane, Center, SHitsId and PCDGroupName of the
            ' copy stay unset, so Initialize or the fields must be filled before it is written.
            Dim newList As New ClsVWHits
            Dim newHit As ClsVWHit
            For Each nHit As ClsVWHit In Me
                ' Each hit is copied through its own Clone, so changes to the new list leave the
                ' original hits unchanged.
                newHit = nHit.Clone
                newList.Add(newHit)
            Next
            Ergebnis = newList
        Catch ex As Exception
            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return Ergebnis
    End Function

    ''' <summary>
    ''' Sets up a list created by the parameterless constructor. The cursor fields are taken from
    ''' the feature only when it already has a command list; otherwise they keep their previous
    ''' values.
    ''' </summary>
    Friend Sub Initialize(_CSVFeature As ClsCSVFeature, _displayName As String)
        Me.CSVFeature = _CSVFeature
        Me.PCDGroupName = $"{_displayName}_{_CSVFeature.Id}"
        If CSVFeature.Cmds IsNot Nothing Then
            cmds = _CSVFeature.Cmds
            cmd = cmds.LastCommand
        End If
    End Sub

#Region "nRelayCommands"
    ''' <summary>
    ''' Created on first access and reused afterwards, so every binding gets the same command
    ''' object.
    ''' </summary>
    Private _Command_WriteVectorPointsToPCD As RelayCommand
    Public ReadOnly Property Command_WriteVectorPointsToPCD As RelayCommand
        Get
            Dim CSVFeature As ClsCSVFeature = Nothing
            If _Command_WriteVectorPointsToPCD Is Nothing Then
                _Command_WriteVectorPointsToPCD = New RelayCommand(
                    Sub(obj As Object)
                        Dim ConstFunktionsName As String = $"{ConstClassName} - {NameOf(Command_WriteVectorPointsToPCD)}"
                        Dim GroupCmd As Command
                        Dim CurrentCmd As Command
                        Try
                            ' The parameter must be a ClsCSVFeature; any other value is reported
                            ' as an error in the message box.
                            CSVFeature = TryCast(obj, ClsCSVFeature)
                            If CSVFeature Is Nothing Then
                                Throw New ArgumentNullException("CSVFeature Is Nothing")
                            End If
                            Dim Struktur As ClsSchreibeStruktur = CSVFeature.Schreibe.Struktur
                            CurrentCmd = CSVFeature.Cmds.CurrentCommand
                            ' A temporary structure label is written first, and the cursor is
                            ' placed above its end label so that the group lands inside the
                            ' structure.
                            Struktur.TmpStrukturLabel(CurrentCmd)
                            CSVFeature.Schreibe.Struktur.wTmpEndlabelCmd.Uid.FindCommandAndPositionCursorAboveIt()
                            CurrentCmd = CSVFeature.Cmds.CurrentCommand
                            ' The group is named SHitsId, which is the ID the CanExecute checks
                            ' and the remove command look up.
                            ClsSchreibeGruppe.SchreibeGruppe(CurrentCmd, Me.SHitsId)
                            ' Writing above the end group places every vector point inside the new
                            ' group.
                            GroupCmd = ClsSchreibeGruppe.wEndGroup.Uid.FindCommandAndPositionCursorAboveIt()
                            For Each nHit As ClsVWHit In Me
                                nHit.SchreibeVectorpunkt(GroupCmd)
                            Next
                            ClsSchreibeGruppe.wStartGroup.Uid.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()
                        Catch ex As Exception
                            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        End Try
                    End Sub,
                    Function(obj As Object) As Boolean
                        CSVFeature = TryCast(obj, ClsCSVFeature)
                        Dim Ergebnis As Boolean
                        ' Writing is allowed only while no command with ID SHitsId exists, so the
                        ' same group cannot be written twice. A parameter that is not a feature
                        ' also yields True.
                        If CSVFeature IsNot Nothing AndAlso CSVFeature.Cmds IsNot Nothing AndAlso CSVFeature.Cmds.Item(Me.SHitsId) IsNot Nothing Then
                            Ergebnis = False
                        Else
                            Ergebnis = True
                        End If
                        Return Ergebnis
                    End Function)
            End If
            Return _Command_WriteVectorPointsToPCD
        End Get
    End Property


    Private _Command_RemoveVectorPointsFromPCD As RelayCommand
    Public ReadOnly Property Command_RemoveVectorPointsFromPCD As RelayCommand
        Get
            Dim CSVFeature As ClsCSVFeature = Nothing
            If _Command_RemoveVectorPointsFromPCD Is Nothing Then
                _Command_RemoveVectorPointsFromPCD = New RelayCommand(
                    Sub(obj As Object)
                        Dim ConstFunktionsName As String = $"{ConstClassName} - {NameOf(Command_RemoveVectorPointsFromPCD)}"
                        Try
                            CSVFeature = TryCast(obj, ClsCSVFeature)
                            If CSVFeature Is Nothing Then
                                Throw New ArgumentNullException("CSVFeature Is Nothing")
                            End If
                            ' Finds the group written by the write command through its ID SHitsId
                            ' and deletes the whole group through its UID.
                            Dim GroupCmd As Command = CSVFeature.Cmds.Item(Me.SHitsId)
                            Dim uidGroup As New ClsUID(GroupCmd)
                            uidGroup.Group.Delete()
                        Catch ex As Exception
                            MessageBox.Show(ex.Message, ConstFunktionsName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        End Try
                    End Sub,
                    Function(obj As Object) As Boolean
                        CSVFeature = TryCast(obj, ClsCSVFeature)
                        Dim Ergebnis As Boolean
                        ' Exactly the reverse of the write check: removal is offered only while a
                        ' command with ID SHitsId exists.
                        If CSVFeature IsNot Nothing AndAlso CSVFeature.Cmds IsNot Nothing AndAlso CSVFeature.Cmds.Item(Me.SHitsId) IsNot Nothing Then
                            Ergebnis = True
                        Else
                            Ergebnis = False
                        End If
                        Return Ergebnis
                    End Function)
            End If
            Return _Command_RemoveVectorPointsFromPCD
        End Get
    End Property

#End Region
End Class

End Namespace
