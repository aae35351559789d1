' Collects the alignment features of a measurement routine. A container holds feature records in a
' collection that reports new and duplicate IDs, plus parallel lists of feature names and ClsUID
' entries, and a command wrapper. Each feature record takes its ID from a ClsUID and derives a
' normalized ID and an RPS status or axis from its comment text. A separate class holds three
' nominal coordinate-system matrices behind wrapper objects. Before ReadStatusFromComment is
' called, CommentOnFeature and the IsNebenRPS or IsPunktZurBerechnungDerSymmetrie flags must
' already be set, because the axis is only parsed when one of those flags is true.
Imports System
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Diagnostics
Imports System.Windows
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.PCDWrapper

Namespace ProcessINSFile

    Public Class ClsAlignmentFeaturesFromMeasurementRoutine

        ''' <summary>
        ''' Feature records are added here; subscribers learn through the events whether an ID was
        ''' new or already present.
        ''' </summary>
        Public Property Items() As New TrackedItemsCollection
        Public Property LevelFeatureList As New List(Of String)
        Public Property RotateFeatureList As New List(Of String)
        Public Property OriginFeatureList As New List(Of String)
        Public Property uidFeatureOfTypePointInMainAlignmentLoopList() As New List(Of ClsUID)
        Public Property uidFeatureInAlignmentLoop() As New List(Of ClsUID)
        Public Property uidFeatureOfTypeHoleList() As New List(Of ClsUID)
        Public Property uidNebenRPSList() As New List(Of ClsUID)

        Public Property uidSymmetriePointFeatureInMainAlignmentLoopList() As New List(Of ClsUID)
        Public Property FeaturesReferencedInSymmetryPointsInMainAlignmentLoopList() As New List(Of String)

        Public Property AlignmentCommmandsWrapper() As New ClsCommandsWrapper

        Public Class TrackedItemsCollection
            Inherits Collection(Of ClsAlignmentFeatureFromMeasurementRoutine)

            Public Event ItemAdded(sender As TrackedItemsCollection, item As ClsAlignmentFeatureFromMeasurementRoutine)

            Public Event DuplicateDetected(sender As TrackedItemsCollection,
                                       existing As ClsAlignmentFeatureFromMeasurementRoutine,
                                       newItem As ClsAlignmentFeatureFromMeasurementRoutine)

            ''' <summary>
            ''' Every insertion path of Collection(Of T) (Add, Insert) goes through this override,
            ''' so each new record is checked against those already stored.
            ''' </summary>
            Protected Overrides Sub InsertItem(index As Integer,
                                           item As ClsAlignmentFeatureFromMeasurementRoutine)
                ' A Nothing item or an item with a Nothing ID never matches, because IDsMatch
                ' returns False for Nothing, so such items always go down the "added" branch.
                Dim existing = Me.FirstOrDefault(Function(x) IDsMatch(x.ID, item?.ID))
                If existing IsNot Nothing Then
                    Trace.WriteLine($"[Items.Add DUPLICATE] existing='{existing.ID}' new='{item?.ID}' Count={Count}")
                    RaiseEvent DuplicateDetected(Me, existing, item)
                Else
                    ' The count is logged as Count + 1 because the base insertion has not run yet.
                    Trace.WriteLine($"[Items.Add] '{item?.ID}' – Count nach Add={Me.Count + 1}")
                    RaiseEvent ItemAdded(Me, item)
                End If
                ' The base insertion runs in both branches, so a duplicate is still stored and
                ' DuplicateDetected only reports it. Handlers of either event run before the item
                ' is in the collection.
                MyBase.InsertItem(index, item)
            End Sub

            ''' <summary>
            ''' Leading underscores are removed first and whitespace second, then the values are
            ''' compared ignoring case. For example, "_P1 " matches "p1", but " _P1" becomes "_P1"
            ''' and does not match "P1".
            ''' </summary>
            Private Shared Function IDsMatch(a As String, b As String) As Boolean
                If a Is Nothing OrElse b Is Nothing Then Return False
                Return String.Equals(a.TrimStart("_"c).Trim(),
                                 b.TrimStart("_"c).Trim(),
                                 StringComparison.OrdinalIgnoreCase)
            End Function

        End Class


    End Class


    Public Class ClsAlignmentFeatureFromMeasurementRoutine

        Enum ENUM_ALIGN_FEATURETYPE
            RPS
            NEBEN_PRS
            NEBEN_NEBEN_RPS
        End Enum

        Enum ENUM_NEBENRPS_AXIS
            UNKNOWN
            Fx
            Fy
            Fz
        End Enum


        ''' <summary>
        ''' uidCommand must not be Nothing, since its ID is read directly.
        ''' </summary>
        Public Sub New(uidCommand As ClsUID)
            uidFeature = uidCommand
            ID = uidCommand.ID
        End Sub
        Public Property Tpye As ENUM_ALIGN_FEATURETYPE
        Public Property ID As String

        Public Property uidFeature As ClsUID
        Public Property IsRPS_Fx As Boolean
        Public Property IsRPS_Fy As Boolean
        Public Property IsRPS_Fz As Boolean

        Public Property CommentOnFeature() As String
        Public Property IsNebenRPS As Boolean
        Public Property IsPunktZurBerechnungDerSymmetrie As Boolean

        Public Property NebenRPSAxis As ENUM_NEBENRPS_AXIS = ENUM_NEBENRPS_AXIS.UNKNOWN

        ''' <summary>
        ''' With no UID, the integer 999999 is implicitly converted and returned as the string
        ''' "999999".
        ''' </summary>
        Public ReadOnly Property IndexInPP As String
            Get
                If uidFeature IsNot Nothing Then
                    Return uidFeature.IndexInPP
                Else
                    Return 999999
                End If
            End Get
        End Property
        ''' <summary>
        ''' Reading this property rewrites ID itself. "P1.ITEM" becomes "P1" and "P1_PO_N" becomes
        ''' "P1". Replace removes every occurrence of the suffix text, not only the trailing one,
        ''' and the suffix checks are case-sensitive, so "p1_po" comes back as "P1_PO". A Nothing ID
        ''' throws.
        ''' </summary>
        Public ReadOnly Property IDInFeatureAndOprList As String
            Get
                If ID.Contains("ITEM") Then
                    Dim singleVals = ID.Split("."c)
                    ID = singleVals(0)
                End If

                If ID.EndsWith("_PO") Then
                    ID = ID.Replace("_PO", "")
                End If

                If ID.EndsWith("_PO_N") Then
                    ID = ID.Replace("_PO_N", "")
                End If

                Return ID.ToUpper
            End Get
        End Property

        ''' <summary>
        ''' Returns True when a status token can be found in the comment. Only for neben-RPS or
        ''' symmetry points is an "f"-prefixed token also turned into NebenRPSAxis.
        ''' </summary>
        Public Function ReadStatusFromComment() As Boolean
            Dim returnValue As Boolean = False

            Dim methodeName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}",
                                                      NameOf(ClsAlignmentFeatureFromMeasurementRoutine),
                                                      NameOf(ReadStatusFromComment))
            Dim strFeatureInComment As String
            Dim strStatus As String
            Dim singleVals As String()

            Try
                If String.IsNullOrEmpty(CommentOnFeature) Then
                    Return False
                End If

                strStatus = String.Empty

                strFeatureInComment = CommentOnFeature
                ' The text is cut to start at the first "RPS", so any prefix such as "Punkt " is
                ' ignored. "Punkt RPS_1_fx" becomes "RPS_1_fx".
                If CommentOnFeature.Contains("RPS") Then
                    Dim p = CommentOnFeature.IndexOf("RPS")
                    strFeatureInComment = CommentOnFeature.Substring(p)
                End If

                ' The separator is tried in the order underscore, then space, then brackets, and
                ' exactly three parts are required. "RPS_1_fx" gives "fx", "RPS 1 fy" gives "fy",
                ' and "RPS[fz]" splits into "RPS", "fz" and "" and gives "fz".
                If strFeatureInComment.Contains("_") Then
                    singleVals = strFeatureInComment.Split("_"c)

                    If singleVals.Length = 3 Then
                        strStatus = singleVals(2)
                    End If
                Else

                    If strFeatureInComment.Contains(" ") Then
                        singleVals = strFeatureInComment.Split(" "c)

                        If singleVals.Length = 3 Then
                            strStatus = singleVals(2)

                        End If
                    Else
                        singleVals = strFeatureInComment.Split("["c, "]"c)

                        If singleVals.Length = 3 Then
                            strStatus = singleVals(1)
                        End If
                    End If
                End If

                If Not String.IsNullOrEmpty(strStatus) Then
                    returnValue = True

                    If IsNebenRPS OrElse
                            IsPunktZurBerechnungDerSymmetrie Then
                        If strStatus.StartsWith("f") Then
                            ' Replace removes every "f", so "fx" becomes "x". If the remainder is
                            ' not exactly x, y or z, NebenRPSAxis keeps its previous value.
                            strStatus = strStatus.Replace("f", "")

                            Select Case strStatus
                                Case "x"
                                    NebenRPSAxis = ENUM_NEBENRPS_AXIS.Fx
                                Case "y"
                                    NebenRPSAxis = ENUM_NEBENRPS_AXIS.Fy
                                Case "z"
                                    NebenRPSAxis = ENUM_NEBENRPS_AXIS.Fz
                            End Select

                        End If

                    End If

                End If

            Catch ex As Exception
                ' Errors are shown as a warning dialog instead of being passed on, and the method
                ' returns the value reached so far.
                MessageBox.Show(ex.Message, methodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return returnValue

        End Function

        Public Overrides Function ToString() As String
            Return ID
        End Function

    End Class


    ''' <summary>
    ''' Takes the CAD, feature and plane coordinate systems as wrappers and exposes their DmisMatrix
    ''' objects. A getter throws if its wrapper property is Nothing.
    ''' </summary>
    Public Class ClsAlignmentMatrix
        Public Sub New(_NominalCadKS As ClsDmisMatrixWrapper, _FeatureKS As ClsDmisMatrixWrapper, _PlaneKS As ClsDmisMatrixWrapper)
            NominalCadKSWrapped = _NominalCadKS
            NominalFeatureKSWrapped = _FeatureKS
            NominalPlaneKSWrapped = _PlaneKS
        End Sub

        Public ReadOnly Property NominalCadKS As PCDLRN.DmisMatrix
            Get
                Return NominalCadKSWrapped.DmisMatrix
            End Get
        End Property

        Public ReadOnly Property NominalPlaneKS As PCDLRN.DmisMatrix
            Get
                Return NominalPlaneKSWrapped.DmisMatrix
            End Get
        End Property

        Public ReadOnly Property NominalFeatureKS As PCDLRN.DmisMatrix
            Get
                Return NominalFeatureKSWrapped.DmisMatrix
            End Get
        End Property

        Public Property NominalCadKSWrapped As ClsDmisMatrixWrapper
        Public Property NominalPlaneKSWrapped As ClsDmisMatrixWrapper
        Public Property NominalFeatureKSWrapped As ClsDmisMatrixWrapper

    End Class
End Namespace
