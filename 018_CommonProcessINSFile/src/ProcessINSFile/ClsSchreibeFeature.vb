' Writes PCDLRN measurement-program commands for one feature read from CSV. It can write nominal
' reference lines with a distance between them, auto planes, measured features built from hit
' lists, and constructed features built from referenced IDs. Each public method takes a command,
' works on that command's parent Commands collection, adds new commands at the insertion point,
' and returns a command to continue from, so calls can be chained by passing each result into the
' next call. ClsUID objects keep a handle on group markers and result commands so the code can
' find them again and move the cursor after more commands are inserted. A Nothing input command
' yields Nothing, and any exception is shown in a warning box before the input command is
' returned.
Imports System.Globalization
Imports Common.PCDWrapper
Imports Common.Math.SOLLETIX
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports PCDLRN


Namespace ProcessINSFile
    ''' <summary>
    ''' Serializable marks the type for .NET serialization, and that only succeeds if the inherited
    ''' base class is serializable as well.
    ''' </summary>
    <Serializable()>
    Public Class ClsSchreibeFeature

        Inherits ClsSchreibeBaseClass

#Region "Constructors"
        ''' <summary>
        ''' The parameterless constructor hands nothing to the base. WriteLineBetweenTwoPoints,
        ''' MeasFeature, ConstFeature, and MeasPlane when given an ID never read CSVFeature, so they
        ''' can run on such an instance.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Hands the CSV feature to the base constructor. The write methods later read its ID,
        ''' feature type, point, vector, DVar1, DVar2, label, orientation vector and IPD defaults.
        ''' </summary>
        Public Sub New(_CSVFeature As ClsCSVFeature)
            MyBase.New(_CSVFeature)
        End Sub
#End Region


#Region "Public Overrides Functions"

        ''' <summary>
        ''' Schreibt das Feature in das Defiginitonsverzeichniss
        ''' </summary>
        Public Overloads Function WriteNominalFeatureWithLineInFeatureDirection(cmd As PCDLRN.Command, _line As Line) As PCDLRN.Command
            ' cmd1 keeps the caller's command, so the catch path and the final fall-through can
            ' return it unchanged even after cmd has been reassigned to cursor positions.
            Dim cmd1 As Command = cmd

            ' Title for the warning box in the catch, formatted as "Class ClsSchreibeFeature -
            ' WriteNominalFeatureWithLineInFeatureDirection()".
            Dim strClassName As String = String.Format(CultureInfo.CurrentCulture, "Class {0} - {1}()", "ClsSchreibeFeature", "WriteNominalFeatureWithLineInFeatureDirection")

            Try
                If cmd Is Nothing Then
                    Return Nothing

                End If

                ' All new commands go into the collection that owns cmd. Unlike the other write
                ' methods, this one does not call InsertionPointAfter(cmd) first, so the group
                ' lands wherever the collection's insertion point currently is.
                Dim cmds As Commands = cmd.Parent
                Dim uidNominalFeaturesBegin As ClsUID = New ClsUID
                Dim uidNominalFeaturesEnd As ClsUID = New ClsUID


                ' The begin and end markers are added back to back before any content. Everything
                ' written afterwards can then be placed between them by moving the cursor behind
                ' the begin marker.
                Dim cmdNominalFeaturesBegin As Command = cmds.Add(OBTYPE.OBTYPE_GRP_BEGINPROT, True)
                ' The UIDs keep a handle on both markers, so they can be found again after other
                ' commands have been inserted between them.
                uidNominalFeaturesBegin = CType(New ClsUID(cmdNominalFeaturesBegin), ClsUID)


                Dim cmdNominalFeaturesEnd As Command = cmds.Add(OBTYPE.OBTYPE_GRP_ENDPROT, True)
                uidNominalFeaturesEnd = CType(New ClsUID(cmdNominalFeaturesEnd), ClsUID)

                ' The group is named after the feature label's Group_Definition rather than after
                ' the feature ID, which is what WriteLineInFeatureDirection uses.
                cmdNominalFeaturesBegin.ID = CSVFeature.FeatureLabel.Group_Definition

                ' Moves the insertion point right behind the begin marker, so the following Add
                ' calls fill the group in front of the end marker.
                cmd = uidNominalFeaturesBegin.FindCommandAndPositionCursorBehindIt

                'Write The Line

                'Nominal Feature
                Dim cmdNominalFeature As Command = Nothing


                ' The nominal line carries the feature location: point and direction from _line,
                ' written as nominal data in machine coordinates.
                cmdNominalFeature = cmds.Add(OBTYPE.OBTYPE_LINE, True)
                cmdNominalFeature.Marked = True

                ' The ID follows the pattern NOMINAL_FEATURE_<feature ID>, so feature ID 42 gives
                ' NOMINAL_FEATURE_42.
                cmdNominalFeature.ID = $"NOMINAL_FEATURE_{CSVFeature.ID}"

                With cmdNominalFeature.FeatureCommand
                    .PutData(_line.Point.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_POINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                    .PutData(_line.Vector.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)

                    ' The feature type chooses the extra nominal data. Circles get an end point,
                    ' while cones and cylinders also get the CAD orientation vector and a second
                    ' point. Any other type keeps just point and vector and skips Evaluate, going
                    ' straight to the shared toggles and Compute.
                    Select Case CSVFeature.PCDFeatureFeatureType
                        Case OBTYPE.OBTYPE_CIR
                            ' DVar1 is placed in the X of an otherwise zero point, so DVar1 = 12.5
                            ' gives (12.5, 0, 0), which is written as the end point.
                            Dim PointOnSurface As Point = New Point(CSVFeature.DVar1, 0, 0)
                            .PutData(PointOnSurface.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_ENDPOINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                            .Evaluate()

                            ' The CONECIRCLE2 toggle index set after Evaluate depends on the type:
                            ' 4 for circles, 7 for cones and 8 for cylinders.
                            cmdNominalFeature.SetToggleString(4, ENUM_FIELD_TYPES.TYPE_CONECIRCLE2, False)

                        Case OBTYPE.OBTYPE_CON, OBTYPE.OBTYPE_CYL

                            'Orientationsvektor
                            .PutData(CSVFeature.MathAttibutesMTA.FeatureOrientVektorCAD.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_ORIENTVEC, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)

                            Dim PointOnSurface As Point = New Point(CSVFeature.DVar1, 0, 0)
                            ' DVar2 fills the X of the VEC2 field the same way DVar1 fills the end
                            ' point. With DVar1 = 10 and DVar2 = 5, the two values written are
                            ' (10, 0, 0) and (5, 0, 0).
                            Dim PointOnAxis As Point = New Point(CSVFeature.DVar2, 0, 0)
                            .PutData(PointOnSurface.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_ENDPOINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                            .PutData(PointOnAxis.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_VEC2, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                            .Evaluate()

                            ' This inner selection only picks the CONECIRCLE2 toggle index for the
                            ' two types that reach this branch.
                            Select Case CSVFeature.PCDFeatureFeatureType
                                Case OBTYPE.OBTYPE_CON
                                    cmdNominalFeature.SetToggleString(7, ENUM_FIELD_TYPES.TYPE_CONECIRCLE2, False)

                                Case OBTYPE.OBTYPE_CYL
                                    cmdNominalFeature.SetToggleString(8, ENUM_FIELD_TYPES.TYPE_CONECIRCLE2, False)

                            End Select
                    End Select

                    ' These two display toggles are set for every feature type, after the
                    ' type-specific data has been written.
                    cmdNominalFeature.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_STYLEFORMOV, False)

                    cmdNominalFeature.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_IDTEXTS, False)

                    ' Compute and ReDraw run last, once all data and toggles are in place.
                    cmdNominalFeature.Compute()

                    cmdNominalFeature.ReDraw()

                End With


                'Master Center
                Dim cmdMasterCenter As Command = cmds.Add(OBTYPE.OBTYPE_LINE, True)
                cmdMasterCenter.Marked = True

                ' The distance command below refers to the two center lines by these strings. The
                ' IDs set on the lines and the references written later come from the same
                ' variables and must stay identical.
                Dim strMasterCenterRefStartID As String = $"CENTER_{CSVFeature.ID}"
                Dim strMasterCenterRefEndID As String = $"CENTER100_{CSVFeature.ID}"

                cmdMasterCenter.ID = strMasterCenterRefStartID

                ' The first center line reuses the nominal line's point and vector unchanged.
                With cmdMasterCenter.FeatureCommand
                    .PutData(_line.Point.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_POINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                    .PutData(_line.Vector.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)

                    .Evaluate()

                    cmdMasterCenter.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_CONECIRCLE2, False)

                    cmdMasterCenter.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_STYLEFORMOV, False)

                    cmdMasterCenter.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_IDTEXTS, False)

                    cmdMasterCenter.Compute()
                    cmdMasterCenter.ReDraw()
                End With

                'Master Center 100
                Dim _Masterpoint As Point = _line.Point + _line.Vector * 100

                ' The second center line starts 100 units along the line vector from the line
                ' point, so point (10, 20, 0) with vector (0, 0, 1) gives (10, 20, 100). The
                ' vector is scaled as given, so the offset is 100 times its length.
                Dim cmdMasterCenter100 As Command = cmds.Add(OBTYPE.OBTYPE_LINE, True)
                cmdMasterCenter100.Marked = True

                cmdMasterCenter100.ID = strMasterCenterRefEndID

                With cmdMasterCenter100.FeatureCommand
                    .PutData(_Masterpoint.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_POINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                    ' Both center lines share the same direction; only their start points differ.
                    .PutData(_line.Vector.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                    .Evaluate()

                    cmdMasterCenter100.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_CONECIRCLE2, False)

                    cmdMasterCenter100.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_STYLEFORMOV, False)

                    cmdMasterCenter100.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_IDTEXTS, False)

                    cmdMasterCenter100.Compute()
                    cmdMasterCenter100.ReDraw()

                End With

                'Messrichtung
                Dim cmdMessrichtung As Command = cmds.Add(OBTYPE.OBTYPE_DIS, True)
                ' A distance command named Solllochrichtung_<feature ID> is placed after both
                ' center lines, because its references must name commands that already exist.
                cmdMessrichtung.Marked = True
                cmdMessrichtung.ID = $"Solllochrichtung_{CSVFeature.ID}"

                ' Reference slot 1 takes the CENTER line and slot 2 the CENTER100 line, which sets
                ' the order of the two ends of the distance.
                cmdMessrichtung.PutText(strMasterCenterRefStartID, PCDLRN.ENUM_FIELD_TYPES.TYPE_REFERENCES, 1)
                cmdMessrichtung.PutText(strMasterCenterRefEndID, PCDLRN.ENUM_FIELD_TYPES.TYPE_REFERENCES, 2)
                cmdMessrichtung.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_IDTEXTS, False)
                cmdMessrichtung.SetToggleString(2, ENUM_FIELD_TYPES.TYPE_JUSTPANEL, False)
                cmdMessrichtung.SetToggleString(2, ENUM_FIELD_TYPES.TYPE_PLACEMENTNDIR, False)
                cmdMessrichtung.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_TEXTDOTS, False)
                cmdMessrichtung.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_TEXTTEXT, False)
                ' Field values are written as text: "3" into FREPREDIG here and "0" into
                ' INFOAVAROLE below.
                cmdMessrichtung.PutText("3", ENUM_FIELD_TYPES.TYPE_FREPREDIG, False)
                cmdMessrichtung.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_VARIABLEAUSGABE, False)

                cmdMessrichtung.PutText("0", ENUM_FIELD_TYPES.TYPE_INFOAVAROLE, False)

                ' The distance only gets Evaluate and ReDraw, with no Compute call as the lines
                ' receive.
                With cmdMessrichtung.FeatureCommand
                    .Evaluate()
                End With

                cmdMessrichtung.ReDraw()


                'Gute Ende
                cmd = uidNominalFeaturesBegin.FindCommandAndPositionCursorBehindIt


                ' The cursor is moved back behind the begin marker, and the PROTCOL toggle is set
                ' on the command that this lookup returns.
                cmd.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_PROTCOL, False)

                ' Finally the cursor goes behind the end marker so the caller continues after the
                ' whole group. That command is returned when found, otherwise cmd1 is.
                cmd = uidNominalFeaturesEnd.FindCommandAndPositionCursorBehindIt
                If Not cmd Is Nothing Then
                    Return cmd
                End If

            Catch ex As Exception
                ' On failure the message is shown and the caller's original command comes back.
                ' Commands already added before the exception are not removed here.
                System.Windows.MessageBox.Show(ex.Message, strClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return cmd1
        End Function
        ''' <summary>
        ''' Schreibt das Feature in das Defiginitonsverzeichniss
        ''' </summary>
        Public Overloads Function WriteLineInFeatureDirection(cmd As PCDLRN.Command, _line As Line) As PCDLRN.Command
            Dim cmd1 As Command = cmd

            ' Title for the warning box in the catch, naming this method.
            Dim strClassName As String = String.Format(CultureInfo.CurrentCulture, "Class {0} - {1}()", "ClsSchreibeFeature", "WriteLineInFeatureDirection")

            Try
                If cmd Is Nothing Then
                    Return Nothing

                End If


                ' The insertion point is first set after cmd, then moved again once the <ID>_SK
                ' command has been found.
                Dim cmds As Commands = cmd.Parent

                Dim uidStartCommand As New ClsUID(cmd)


                cmds.InsertionPointAfter(cmd)

                Dim uidNominalFeaturesBegin As ClsUID = New ClsUID
                Dim uidNominalFeaturesEnd As ClsUID = New ClsUID


                ' The group is anchored on the command named <feature ID>_SK, for example 42_SK.
                ' If that command is missing, the method returns cmd and writes nothing.
                Dim cmdSK As Command = cmds.Item($"{CSVFeature.ID}_SK")
                If cmdSK Is Nothing Then
                    Return cmd
                End If

                cmdSK.Prev()
                ' The insertion point is put after the _SK command, so the definition group begins
                ' right behind it rather than behind cmd.
                cmds.InsertionPointAfter(cmdSK)

                Dim cmdNominalFeaturesBegin As Command = cmds.Add(OBTYPE.OBTYPE_GRP_BEGINPROT, True)
                uidNominalFeaturesBegin = CType(New ClsUID(cmdNominalFeaturesBegin), ClsUID)

                Dim cmdNominalFeaturesEnd As Command = cmds.Add(OBTYPE.OBTYPE_GRP_ENDPROT, True)
                uidNominalFeaturesEnd = CType(New ClsUID(cmdNominalFeaturesEnd), ClsUID)

                ' The group is named DEFINITION_<feature ID>, not after the label's
                ' Group_Definition as in the other nominal writer.
                cmdNominalFeaturesBegin.ID = $"DEFINITION_{CSVFeature.ID}"


                ' The cursor goes behind the begin marker, so the lines and the distance land
                ' inside the group.
                cmd = uidNominalFeaturesBegin.FindCommandAndPositionCursorBehindIt

                'Write The Line

                'Nominal Feature
                Dim cmdNominalFeature As Command = cmds.Add(OBTYPE.OBTYPE_LINE, True)
                cmdNominalFeature.Marked = True

                cmdNominalFeature.ID = $"NOMINAL_FEATURE_{CSVFeature.ID}"

                With cmdNominalFeature.FeatureCommand
                    .PutData(_line.Point.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_POINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                    .PutData(_line.Vector.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)

                    ' Only circles and cones get extra nominal data here. A cylinder falls through
                    ' with just point and vector, without Evaluate and without a CONECIRCLE2
                    ' toggle.
                    Select Case CSVFeature.PCDFeatureFeatureType
                        Case OBTYPE.OBTYPE_CIR
                            Dim PointOnSurface As Point = New Point(CSVFeature.DVar1, 0, 0)
                            .PutData(PointOnSurface.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_ENDPOINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                            .Evaluate()

                            cmdNominalFeature.SetToggleString(4, ENUM_FIELD_TYPES.TYPE_CONECIRCLE2, False)

                        Case OBTYPE.OBTYPE_CON

                            'Orientationsvektor
                            .PutData(CSVFeature.MathAttibutesMTA.FeatureOrientVektorCAD.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_ORIENTVEC, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)

                            ' The DVar values are placed in X as before: DVar1 = 8 gives an end
                            ' point of (8, 0, 0).
                            Dim PointOnSurface As Point = New Point(CSVFeature.DVar1, 0, 0)
                            Dim PointOnAxis As Point = New Point(CSVFeature.DVar2, 0, 0)
                            .PutData(PointOnSurface.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_ENDPOINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                            .PutData(PointOnAxis.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_VEC2, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                            .Evaluate()

                            ' Index 7 is the cone value, matching the cone branch of the first
                            ' method.
                            cmdNominalFeature.SetToggleString(7, ENUM_FIELD_TYPES.TYPE_CONECIRCLE2, False)
                    End Select

                    cmdNominalFeature.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_STYLEFORMOV, False)

                    cmdNominalFeature.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_IDTEXTS, False)

                    cmdNominalFeature.Compute()


                    cmdNominalFeature.ReDraw()

                End With


                'Master Center
                Dim cmdMasterCenter As Command = cmds.Add(OBTYPE.OBTYPE_LINE, True)
                cmdMasterCenter.Marked = True

                ' The CENTER/CENTER100 naming matches
                ' WriteNominalFeatureWithLineInFeatureDirection, and the distance below depends on
                ' these exact strings.
                Dim strMasterCenterRefStartID As String = $"CENTER_{CSVFeature.ID}"
                Dim strMasterCenterRefEndID As String = $"CENTER100_{CSVFeature.ID}"

                cmdMasterCenter.ID = strMasterCenterRefStartID

                With cmdMasterCenter.FeatureCommand
                    .PutData(_line.Point.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_POINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                    .PutData(_line.Vector.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)

                    .Evaluate()

                    cmdMasterCenter.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_CONECIRCLE2, False)

                    cmdMasterCenter.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_STYLEFORMOV, False)

                    cmdMasterCenter.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_IDTEXTS, False)

                    cmdMasterCenter.Compute()
                    cmdMasterCenter.ReDraw()
                End With

                'Master Center 100
                Dim _Masterpoint As Point = _line.Point + _line.Vector * 100

                ' The offset start point is point + 100 × vector, computed the same way as in the
                ' first method.
                Dim cmdMasterCenter100 As Command = cmds.Add(OBTYPE.OBTYPE_LINE, True)
                cmdMasterCenter100.Marked = True

                cmdMasterCenter100.ID = strMasterCenterRefEndID

                With cmdMasterCenter100.FeatureCommand
                    .PutData(_Masterpoint.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_POINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                    .PutData(_line.Vector.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                    .Evaluate()

                    cmdMasterCenter100.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_CONECIRCLE2, False)

                    cmdMasterCenter100.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_STYLEFORMOV, False)

                    cmdMasterCenter100.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_IDTEXTS, False)

                    cmdMasterCenter100.Compute()
                    cmdMasterCenter100.ReDraw()

                End With

                'Messrichtung
                Dim cmdMessrichtung As Command = cmds.Add(OBTYPE.OBTYPE_DIS, True)
                cmdMessrichtung.Marked = True
                ' The distance is named Solllochrichtung_<feature ID> and references CENTER in
                ' slot 1 and CENTER100 in slot 2.
                cmdMessrichtung.ID = $"Solllochrichtung_{CSVFeature.ID}"

                cmdMessrichtung.PutText(strMasterCenterRefStartID, PCDLRN.ENUM_FIELD_TYPES.TYPE_REFERENCES, 1)
                cmdMessrichtung.PutText(strMasterCenterRefEndID, PCDLRN.ENUM_FIELD_TYPES.TYPE_REFERENCES, 2)
                cmdMessrichtung.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_IDTEXTS, False)
                cmdMessrichtung.SetToggleString(2, ENUM_FIELD_TYPES.TYPE_JUSTPANEL, False)
                cmdMessrichtung.SetToggleString(2, ENUM_FIELD_TYPES.TYPE_PLACEMENTNDIR, False)
                cmdMessrichtung.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_TEXTDOTS, False)
                cmdMessrichtung.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_TEXTTEXT, False)
                cmdMessrichtung.PutText("3", ENUM_FIELD_TYPES.TYPE_FREPREDIG, False)
                cmdMessrichtung.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_VARIABLEAUSGABE, False)

                cmdMessrichtung.PutText("0", ENUM_FIELD_TYPES.TYPE_INFOAVAROLE, False)

                With cmdMessrichtung.FeatureCommand
                    .Evaluate()
                End With

                cmdMessrichtung.ReDraw()


                'Gute Ende
                cmd = uidNominalFeaturesBegin.FindCommandAndPositionCursorBehindIt


                ' The PROTCOL toggle goes on the command returned when the cursor is placed behind
                ' the begin marker.
                cmd.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_PROTCOL, False)

                ' The command behind the end marker is kept in cmd1 only as a fallback result, not
                ' returned right away.
                cmd = uidNominalFeaturesEnd.FindCommandAndPositionCursorBehindIt
                If Not cmd Is Nothing Then
                    cmd1 = cmd
                End If

                ' The preferred result is the command found above <feature ID>_EK, so later
                ' writing goes in front of that command. The end-marker command, or the original
                ' cmd, is returned only if this lookup yields Nothing.
                cmd = (New ClsUID(cmds.Item($"{CSVFeature.ID}_EK"))).FindCommandAndPositionCursorAboveIt
                If Not cmd Is Nothing Then
                    Return cmd
                End If

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, strClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return cmd1
        End Function
        ''' <summary>
        ''' Writes two nominal lines, P1 and P2, from two vector points and a distance LINE_P1_P2
        ''' between them, all inside a group DEFINITION_P1_P2 placed after cmd.
        ''' </summary>
        Public Overloads Function WriteLineBetweenTwoPoints(cmd As PCDLRN.Command, _VP1 As VectorPoint, _VP2 As VectorPoint) As PCDLRN.Command
            Dim cmd1 As Command = cmd

            Dim strClassName As String = String.Format(CultureInfo.CurrentCulture, "Class {0} - {1}()", "ClsSchreibeFeature", "WriteLineBetweenTwoPoints")

            Try
                If cmd Is Nothing Then
                    Return Nothing

                End If


                Dim cmds As Commands = cmd.Parent

                Dim uidStartCommand As New ClsUID(cmd)


                ' New commands start right after cmd.
                cmds.InsertionPointAfter(cmd)

                Dim uidNominalFeaturesBegin As ClsUID = New ClsUID
                Dim uidNominalFeaturesEnd As ClsUID = New ClsUID


                Dim cmdNominalFeaturesBegin As Command = cmds.Add(OBTYPE.OBTYPE_GRP_BEGINPROT, True)
                uidNominalFeaturesBegin = CType(New ClsUID(cmdNominalFeaturesBegin), ClsUID)

                Dim cmdNominalFeaturesEnd As Command = cmds.Add(OBTYPE.OBTYPE_GRP_ENDPROT, True)
                uidNominalFeaturesEnd = CType(New ClsUID(cmdNominalFeaturesEnd), ClsUID)

                ' Every ID in this method is a fixed string, and none depends on CSVFeature, which
                ' this method never reads.
                cmdNominalFeaturesBegin.ID = $"DEFINITION_P1_P2"


                cmd = uidNominalFeaturesBegin.FindCommandAndPositionCursorBehindIt

                'Write The Line

                'Punkt1
                Dim cmdP1 As Command = cmds.Add(OBTYPE.OBTYPE_LINE, True)
                cmdP1.Marked = True

                ' The distance finds the two lines through these names, so they must match the IDs
                ' set on cmdP1 and cmdP2.
                Dim strP1 As String = $"P1"
                Dim strP2 As String = $"P2"

                cmdP1.ID = strP1

                With cmdP1.FeatureCommand
                    ' Each line takes both its point and its vector from its own VectorPoint.
                    .PutData(_VP1.Point.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_POINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                    '    'Orientationsvektor
                    .PutData(_VP1.Vector.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)

                    .Evaluate()

                    ' P1 and P2 get the same toggle values that the center lines in the other
                    ' methods receive.
                    cmdP1.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_CONECIRCLE2, False)

                    cmdP1.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_STYLEFORMOV, False)

                    cmdP1.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_IDTEXTS, False)

                    cmdP1.Compute()


                    cmdP1.ReDraw()

                End With


                'Punkt2
                Dim cmdP2 As Command = cmds.Add(OBTYPE.OBTYPE_LINE, True)
                cmdP2.Marked = True


                cmdP2.ID = strP2

                With cmdP2.FeatureCommand
                    .PutData(_VP2.Point.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_POINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                    '    'Orientationsvektor
                    .PutData(_VP2.Vector.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)

                    .Evaluate()

                    cmdP2.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_CONECIRCLE2, False)

                    cmdP2.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_STYLEFORMOV, False)

                    cmdP2.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_IDTEXTS, False)

                    cmdP2.Compute()


                    cmdP2.ReDraw()

                End With


                'Messrichtung
                Dim cmdMessrichtung As Command = cmds.Add(OBTYPE.OBTYPE_DIS, True)
                cmdMessrichtung.Marked = True

                ' Slot 1 references P1 and slot 2 references P2, so the distance runs from the
                ' first vector point to the second.
                cmdMessrichtung.ID = $"LINE_P1_P2"

                cmdMessrichtung.PutText(strP1, ENUM_FIELD_TYPES.TYPE_REFERENCES, 1)
                cmdMessrichtung.PutText(strP2, ENUM_FIELD_TYPES.TYPE_REFERENCES, 2)
                cmdMessrichtung.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_IDTEXTS, False)
                cmdMessrichtung.SetToggleString(2, ENUM_FIELD_TYPES.TYPE_JUSTPANEL, False)
                cmdMessrichtung.SetToggleString(2, ENUM_FIELD_TYPES.TYPE_PLACEMENTNDIR, False)
                cmdMessrichtung.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_TEXTDOTS, False)
                cmdMessrichtung.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_TEXTTEXT, False)
                cmdMessrichtung.PutText("3", ENUM_FIELD_TYPES.TYPE_FREPREDIG, False)
                cmdMessrichtung.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_VARIABLEAUSGABE, False)

                cmdMessrichtung.PutText("0", ENUM_FIELD_TYPES.TYPE_INFOAVAROLE, False)

                ' As in the other distance writers, only Evaluate and ReDraw run, with no Compute.
                cmdMessrichtung.FeatureCommand.Evaluate()
                cmdMessrichtung.ReDraw()


                'Gute Ende
                cmd = uidNominalFeaturesBegin.FindCommandAndPositionCursorBehindIt
                ' The PROTCOL toggle is set on the command returned when the cursor is placed
                ' behind the begin marker.
                cmd.SetToggleString(1, ENUM_FIELD_TYPES.TYPE_PROTCOL, False)

                ' The caller continues behind the end marker when that lookup succeeds, otherwise
                ' behind cmd1.
                cmd = uidNominalFeaturesEnd.FindCommandAndPositionCursorBehindIt
                If Not cmd Is Nothing Then
                    Return cmd
                End If


            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, strClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return cmd1
        End Function


        ''' <summary>
        ''' Kreiert automation_Feature im Meßdefintionsverzeichniss
        ''' </summary>
        Public Function AutoPlane(cmd As PCDLRN.Command) As PCDLRN.Command
            Dim cmd1 As Command = cmd

            ' Title for the warning box in the catch, naming AutoPlane.
            Dim strClassName As String = String.Format(CultureInfo.CurrentCulture, "Class {0} - {1}()", "ClsSchreibeFeature", "AutoPlane")

            Try
                If cmd Is Nothing Then
                    Return Nothing

                End If


                Dim cmds As Commands = cmd.Parent

                ' A command already named with the feature ID counts as a duplicate only if it is
                ' an auto plane; then nothing is written and cmd is returned. A command of another
                ' type with the same ID does not stop the insert.
                Dim cmdOld As Command = cmds.Item(CSVFeature.ID)
                If Not cmdOld Is Nothing Then
                    If cmdOld.Type = OBTYPE.OBTYPE_AUTO_PLANE Then
                        Return cmd

                    End If

                End If


                Dim uidStartCommand As New ClsUID(cmd)

                cmds.InsertionPointAfter(cmd)

                ' The auto plane is inserted directly after cmd. Its ID is the bare feature ID,
                ' which is the name the duplicate check above looks for on a later call.
                Dim cmdAutoPlane As Command = cmds.Add(OBTYPE.OBTYPE_AUTO_PLANE, True)
                cmdAutoPlane.Marked = True

                cmdAutoPlane.ID = CSVFeature.ID
                ' CLRDEF toggle is set to index 3 before any nominal data is written.
                cmdAutoPlane.SetToggleString(3, ENUM_FIELD_TYPES.TYPE_CLRDEF, False)

                ' The nominal vector is written before the point, both taken from CSVFeature in
                ' machine coordinates.
                With cmdAutoPlane.FeatureCommand
                    'Strecke
                    .PutData(CSVFeature.Vector.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)
                    'Punkt
                    .PutData(CSVFeature.Point.ToPCDPointData, PCDLRN.FDATA_TYPES.FDATA_POINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "", PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE)

                End With

                'Attribute schreiben
                If Not CSVFeature.IPDDefaults Is Nothing Then
                    ' Default auto-feature attributes are written only when the feature has
                    ' IPDDefaults; without them this step is skipped.
                    CType(CSVFeature.IPDDefaults.DefAutoPlane, PCDCommonPropertysForAllAutoFeatutes).Write_Defaults(cmdAutoPlane)
                End If

                ' The plane is redrawn but not evaluated or computed in this method.
                cmdAutoPlane.ReDraw()

                ' Returns the new plane command itself, not a command found by moving the cursor
                ' behind it.
                Return cmdAutoPlane

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, strClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return cmd1
        End Function
        ''' <summary>
        ''' Kreiert MeasPlane im Meßdefintionsverzeichniss
        ''' </summary>
        Public Function MeasPlane(cmd As PCDLRN.Command, _Hits As List(Of VectorPoint), Optional _ID As String = Nothing) As PCDLRN.Command
            ' cmd1 keeps the caller's command for the duplicate, failure and fall-through paths.
            Dim cmd1 As Command = cmd

            Dim strClassName As String = String.Format(CultureInfo.CurrentCulture, "Class {0} - {1}()", "ClsSchreibeFeature", "MeasPlane")

            Try
                If cmd Is Nothing Then
                    Return Nothing

                End If


                Dim cmds As Commands = cmd.Parent


                ' The duplicate check uses _ID when given, else CSVFeature.ID. With _ID
                ' Nothing, no ID is set here.
                Dim cmdOld As Command = cmds.Item(If(_ID, CSVFeature.ID))
                ' Only an existing measured plane with that name blocks the write, in which case
                ' cmd comes back unchanged.
                If Not cmdOld Is Nothing Then
                    If cmdOld.Type = OBTYPE.OBTYPE_MEAS_PLANE Then
                        Return cmd

                    End If

                End If

                Dim uidStartCommand As New ClsUID(cmd)

                ' The plane block starts right after cmd.
                cmds.InsertionPointAfter(cmd)

                Dim cmdUpdate As New ClsCommandWrapper()

                '--------------------------------------------------
                ' Measure Plane
                Dim cmdMP As Command = cmds.Add(OBTYPE.OBTYPE_MEAS_PLANE, True)
                Dim prMP As New ClsCommandWrapper(cmdMP)
                With prMP
                    .Marked = True
                    If Not _ID Is Nothing Then .ID = _ID
                End With

                '--------------------------------------------------
                ' Measure Plane result
                cmdMP = cmds.Add(OBTYPE.OBTYPE_EV_RESULTS, True)
                ' The result command is added right after the plane and before any hits. Its
                ' wrapper keeps a UID so the cursor can return behind it at the end.
                Dim prLR As New ClsCommandWrapper(cmdMP)

                '--------------------------------------------------
                With prMP
                    ' The cursor is placed back behind the plane, so the hits are inserted between
                    ' the plane and its result command.
                    .Uid.FindCommandAndPositionCursorBehindIt()
                    ' The hit count is written as text into FREPECHOICE slot 1, so four hits give
                    ' "4". An empty list writes "0" and adds no hit commands.
                    .PutText(_Hits.Count.ToString, ENUM_FIELD_TYPES.TYPE_FREPECHOICE, 1)

                    '--------------------------------------------------
                    For Each VP As VectorPoint In _Hits
                        Dim intIndex As Integer = _Hits.IndexOf(VP) + 1

                        'DetectionHit
                        Dim PExist As Point = VP.Point
                        Dim VExist As Vektor3 = VP.Vector

                        ' Each VectorPoint becomes one detection hit, in list order, with its
                        ' vector as nominal (I, J, K) and its point as nominal (X, Y, Z).
                        cmdMP = cmds.Add(OBTYPE.OBTYPE_DETECTION_HIT, True)
                        Dim pr As New ClsCommandWrapper(cmdMP)

                        pr.WFeature.PutVector(FVECTOR_TYPES.FDATA_VECTOR, FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, VExist.I, VExist.J, VExist.K)
                        pr.WFeature.PutPoint(FPOINT_TYPES.FDATA_POINT, FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PExist.X, PExist.Y, PExist.Z)
                        pr.ReDraw()

                    Next


                End With

                ' The plane is redrawn only if Evaluate reports success. A failed evaluation
                ' leaves the plane and its hits in place without a redraw.
                If prMP.WFeature.Evaluate() Then
                    prMP.ReDraw()

                End If

                ' The returned command comes from moving the cursor behind the result command, so
                ' the next write follows the whole plane block.
                cmd = prLR.Uid.FindCommandAndPositionCursorBehindIt



                Return cmd


            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, strClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return cmd1
        End Function
        ''' <summary>
        ''' Kreiert Messfeature im Meßdefintionsverzeichniss
        ''' </summary>
        Public Function MeasFeature(cmd As PCDLRN.Command, _OBTYPE As OBTYPE, _Hits As List(Of VectorPoint), Optional _ID As String = Nothing) As PCDLRN.Command
            Dim cmd1 As Command = cmd

            ' Title for the warning box in the catch, naming MeasFeature.
            Dim strClassName As String = String.Format(CultureInfo.CurrentCulture, "Class {0} - {1}()", "ClsSchreibeFeature", "MeasFeature")

            Try
                If cmd Is Nothing Then
                    Return Nothing

                End If


                Dim cmds As Commands = cmd.Parent

                ' The duplicate check runs only with a non-empty _ID, and only an existing command
                ' of the same type as _OBTYPE blocks the write. Without an ID, every call adds a
                ' new feature.
                If Not _ID Is Nothing AndAlso Not String.IsNullOrEmpty(_ID) Then
                    'Doubletten vermeiden
                    Dim cmdOldId As Command = cmds.Item(_ID)
                    If Not cmdOldId Is Nothing Then
                        If cmdOldId.Type = _OBTYPE Then
                            Return cmd

                        End If

                    End If

                End If

                Dim uidStartCommand As New ClsUID(cmd)

                ' The feature block starts right after cmd.
                cmds.InsertionPointAfter(cmd)

                Dim cmdUpdate As New ClsCommandWrapper()

                '--------------------------------------------------
                ' Measure Feature
                Dim cmdMP As Command = cmds.Add(_OBTYPE, True)
                ' _OBTYPE chooses the measured feature type; the ID is written only when _ID is
                ' given.
                Dim prMP As New ClsCommandWrapper(cmdMP)
                With prMP
                    .Marked = True
                    If Not _ID Is Nothing Then .ID = _ID
                End With

                '--------------------------------------------------
                ' Measure Feature result
                cmdMP = cmds.Add(OBTYPE.OBTYPE_EV_RESULTS, True)
                Dim prLR As New ClsCommandWrapper(cmdMP)

                '--------------------------------------------------
                With prMP
                    ' The cursor returns behind the feature, so the hits go between the feature
                    ' and its result command.
                    .Uid.FindCommandAndPositionCursorBehindIt()
                    ' The hit count is written as text into FREPECHOICE slot 1, so three hits give
                    ' "3".
                    .PutText(_Hits.Count.ToString, ENUM_FIELD_TYPES.TYPE_FREPECHOICE, 1)

                    '--------------------------------------------------
                    For Each VP As VectorPoint In _Hits
                        Dim intIndex As Integer = _Hits.IndexOf(VP) + 1

                        'DetectionHit
                        Dim PExist As Point = VP.Point
                        Dim VExist As Vektor3 = VP.Vector

                        ' Each VectorPoint becomes one detection hit in list order, carrying its
                        ' nominal vector and point.
                        cmdMP = cmds.Add(OBTYPE.OBTYPE_DETECTION_HIT, True)
                        Dim pr As New ClsCommandWrapper(cmdMP)

                        pr.WFeature.PutVector(FVECTOR_TYPES.FDATA_VECTOR, FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, VExist.I, VExist.J, VExist.K)
                        pr.WFeature.PutPoint(FPOINT_TYPES.FDATA_POINT, FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PExist.X, PExist.Y, PExist.Z)
                        pr.ReDraw()

                    Next


                End With

                ' The feature is redrawn only if Evaluate succeeds.
                If prMP.WFeature.Evaluate() Then
                    prMP.ReDraw()

                End If

                ' The caller continues behind the result command, after the feature and all its
                ' hits.
                cmd = prLR.Uid.FindCommandAndPositionCursorBehindIt

                Return cmd


            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, strClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return cmd1
        End Function

        ''' <summary>
        ''' Kreiert Konstruktionsfeature im Meßdefintionsverzeichniss
        ''' </summary>
        Public Function ConstFeature(cmd As PCDLRN.Command, _OBTYPE As OBTYPE, _ReferencedFeatures As List(Of String), Optional _ID As String = Nothing) As PCDLRN.Command
            Dim cmd1 As Command = cmd

            ' Title for the warning box in the catch, naming ConstFeature.
            Dim strClassName As String = String.Format(CultureInfo.CurrentCulture, "Class {0} - {1}()", "ClsSchreibeFeature", "ConstFeature")

            Try
                If cmd Is Nothing Then
                    Return Nothing

                End If


                Dim cmds As Commands = cmd.Parent

                ' As in MeasFeature, duplicates are checked only for a non-empty _ID and only
                ' against commands of the same type as _OBTYPE.
                If Not _ID Is Nothing AndAlso Not String.IsNullOrEmpty(_ID) Then
                    'Doubletten vermeiden
                    Dim cmdOldId As Command = cmds.Item(_ID)
                    If Not cmdOldId Is Nothing Then
                        If cmdOldId.Type = _OBTYPE Then
                            Return cmd

                        End If

                    End If

                End If

                Dim uidStartCommand As New ClsUID(cmd)

                ' The construct is inserted right after cmd.
                cmds.InsertionPointAfter(cmd)

                Dim cmdUpdate As New ClsCommandWrapper()

                '--------------------------------------------------
                ' Construct Feature
                Dim cmdMP As Command = cmds.Add(_OBTYPE, True)
                ' The construct gets no result command and no hits, only references.
                Dim prMP As New ClsCommandWrapper(cmdMP)
                With prMP
                    .Marked = True
                    If Not _ID Is Nothing Then .ID = _ID
                End With


                '--------------------------------------------------
                With prMP
                    ' The cursor goes behind the new construct, while the references are written
                    ' on the construct command itself through cmdMP.
                    .Uid.FindCommandAndPositionCursorBehindIt()
                    For Each strItem As String In _ReferencedFeatures
                        ' Reference slots are 1-based list positions taken from IndexOf, which
                        ' finds the first match. The list {"A", "B", "A"} therefore gives slots 1,
                        ' 2, 1: the repeated name rewrites slot 1 instead of filling slot 3.
                        Dim intIndex As Integer = _ReferencedFeatures.IndexOf(strItem) + 1

                        cmdMP.PutText(strItem, ENUM_FIELD_TYPES.TYPE_REFERENCES, intIndex)

                    Next

                    ' PROCESS and PLACEMENTNDIR are both set to toggle index 2 once all references
                    ' are in place.
                    cmdMP.SetToggleString(2, ENUM_FIELD_TYPES.TYPE_PROCESS, False)
                    cmdMP.SetToggleString(2, ENUM_FIELD_TYPES.TYPE_PLACEMENTNDIR, False)

                End With

                ' The construct is redrawn only if Evaluate succeeds.
                If prMP.WFeature.Evaluate() Then
                    cmdMP.ReDraw()

                End If

                ' With no result command, the caller continues right behind the construct itself.
                cmd = prMP.Uid.FindCommandAndPositionCursorBehindIt

                Return cmd


            Catch ex As Exception
                ' On failure the message is shown, and any construct already added is not removed
                ' here.
                System.Windows.MessageBox.Show(ex.Message, strClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return cmd1
        End Function

#End Region


    End Class
End Namespace
