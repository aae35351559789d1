' Fills the feature's tolerance group TG with one CSV_TOL entry per measured quantity, and the
' feature type code decides which entries apply. ProcessTOLItemEvlelix copies limits from an
' imported TOL, passes an existing TG's entries to ProcessTOLItem, or falls back to
' CSVSettings.DimensionTolerance. ProcessTOLItemGM builds the same kinds of entries with its own
' type table and takes some limits from ImportDictionary. Every added entry also sets a marker on
' OutputFlags. TG is created on the first added entry, so a feature whose type selects nothing
' keeps TG as Nothing. Both methods catch exceptions and show them in a message box instead of
' rethrowing them.
Imports System.ComponentModel
Imports BaseDataGridControl.ClsDataGrid.DataGridCollection
Imports Common.CommonEnumerations.CommonEnumerations
Imports Common.ConfigurationFiles.Configuration
Imports Common.PPCommands
Imports Common.PPCommands.ppComando
Imports Common.PPCommands.ppComando.ppComment
Imports VALSATIA.CoordSystemClass
Imports VALSATIA.ObjectSizes
Namespace ProcessINSFile


Partial Public Class ClsCSVFeature
    Implements ICloneable, INotifyPropertyChanged, ICSVFeature




    ''' <summary>
    ''' Builds the tolerance entries for one feature by the Evlelix convention. There are three
    ''' paths. With an imported TOL and no TG yet, the TOL limits are copied into new entries. With
    ''' an existing TG, each of its entries is reprocessed. With neither, new entries get the
    ''' default limit from CSVSettings.
    ''' </summary>
    Private Function ProcessTOLItemEvlelix() As Boolean

        ' Returned to the caller. An exception caught below leaves it at whatever value it had.
        Dim ProcessStatus As Boolean = False

        ' Used as the message box title for both the unsupported-type warning and caught
        ' exceptions, so a message shows the class and method.
        Dim MethodName As String = $"{ConstClassName} - {NameOf(ProcessTOLItemEvlelix)}"


        Try


            ' First branch: an imported TOL exists but no group has been built yet. TG is Nothing
            ' on entry here, so the first block that adds an entry creates TG and later blocks
            ' reuse it. If the type selects no entries, TG stays Nothing, and a later call with
            ' the same TOL comes back into this branch.
            If Not TOL Is Nothing AndAlso TG Is Nothing Then

                ' There is one flag per possible entry. The Select below turns on the subset the
                ' type needs, and each flag then drives one block further down, always in the
                ' order X, Y, Z, RT, D, B, L.
                Dim Is_TOLItem_1 As Boolean = False
                Dim Is_TOLItem_2 As Boolean = False
                Dim Is_TOLItem_3 As Boolean = False
                Dim Is_TOLItem_4 As Boolean = False
                Dim Is_TOLItem_5 As Boolean = False
                Dim Is_TOLItem_6 As Boolean = False
                Dim Is_TOLItem_7 As Boolean = False

                ' Worked example: for 612, flags 1, 2, 3 and 5 are set, so TG ends up with X, Y, Z
                ' and D entries in that order, all carrying TOL's upper and lower limits.
                Select Case PCDFeatureFeatureType
                    Case CType(602, PCDLRN.OBTYPE), CType(640, PCDLRN.OBTYPE), CType(642, PCDLRN.OBTYPE)

                        Is_TOLItem_1 = True
                        Is_TOLItem_2 = True
                        Is_TOLItem_3 = True
                        Is_TOLItem_4 = True

                    Case CType(612, PCDLRN.OBTYPE), CType(648, PCDLRN.OBTYPE)

                        Is_TOLItem_1 = True
                        Is_TOLItem_2 = True
                        Is_TOLItem_3 = True
                        Is_TOLItem_5 = True

                    ' 650 is listed here and on the defaults path below.
                    Case CType(618, PCDLRN.OBTYPE), CType(619, PCDLRN.OBTYPE), CType(650, PCDLRN.OBTYPE), CType(651, PCDLRN.OBTYPE)

                        Is_TOLItem_1 = True
                        Is_TOLItem_2 = True
                        Is_TOLItem_3 = True
                        Is_TOLItem_6 = True
                        Is_TOLItem_7 = True

                    Case CType(9235, PCDLRN.OBTYPE)
                        ' Type 9235 adds entries only when OPR and its OperationType are present
                        ' and the operation type is "SYM". Any other operation type sets no flags,
                        ' adds nothing and shows no warning, because Case Else is not reached.
                        If Not OPR Is Nothing AndAlso Not OPR.OperationType Is Nothing Then
                            Select Case OPR.OperationType

                                Case "SYM"

                                    Is_TOLItem_1 = True
                                    Is_TOLItem_2 = True
                                    Is_TOLItem_3 = True

                            End Select
                        End If

                    Case Else
                        ' Only this branch warns about unsupported types. Execution continues
                        ' afterwards with every flag False, so nothing is added.
                        MessageBox.Show($"This feature type is not yet supported - {PCDFeatureFeatureType}", MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)

                End Select

                If Is_TOLItem_1 Then

                    ' Each block sets its OutputFlags marker before it builds and adds the entry.
                    OutputFlags.Is_TolItem_1_ERuleDimension = True

                    Dim TOLItemAdd As New CSV_TOL
                    ' Type "10" goes with axis X, "11" with Y and "12" with Z in every branch of
                    ' both methods.
                    TOLItemAdd.Type = "10"

                    ' Limits are copied as they are from TOL, so every entry in this branch shares
                    ' the same upper and lower bounds. The default-tolerance markers are not
                    ' touched here.
                    TOLItemAdd.Upper = TOL.Upper
                    TOLItemAdd.Lower = TOL.Lower
                    TOLItemAdd.AxisLetter = "X"
                    ' The nominal is the feature's X value; the Y and Z entries use Y and Z the
                    ' same way.
                    TOLItemAdd.Nominal = X
                    ' TG starts as Nothing on this branch, so without this check the Add on the
                    ' next line would fail for the first entry.
                    If TG Is Nothing Then
                        TG = New CSV_TG
                    End If
                    TG.TolItems.Add(TOLItemAdd)

                End If

                If Is_TOLItem_2 Then

                    OutputFlags.Is_TolItem_2_ERuleDimension = True

                    Dim TOLItemAdd As New CSV_TOL
                    TOLItemAdd.Type = "11"

                    TOLItemAdd.Upper = TOL.Upper
                    TOLItemAdd.Lower = TOL.Lower
                    TOLItemAdd.AxisLetter = "Y"
                    TOLItemAdd.Nominal = Y
                    If TG Is Nothing Then
                        TG = New CSV_TG
                    End If
                    TG.TolItems.Add(TOLItemAdd)

                End If

                If Is_TOLItem_3 Then

                    OutputFlags.Is_TolItem_3_ERuleDimension = True

                    Dim TOLItemAdd As New CSV_TOL
                    TOLItemAdd.Type = "12"

                    TOLItemAdd.Upper = TOL.Upper
                    TOLItemAdd.Lower = TOL.Lower
                    TOLItemAdd.AxisLetter = "Z"
                    TOLItemAdd.Nominal = Z
                    If TG Is Nothing Then
                        TG = New CSV_TG
                    End If
                    TG.TolItems.Add(TOLItemAdd)

                End If

                If Is_TOLItem_4 Then

                    OutputFlags.Is_TolItem_4_ERuleDimension = True

                    Dim TOLItemAdd As New CSV_TOL
                    ' Type "3" is also used for the B entry below, so only AxisLetter tells the RT
                    ' and B entries apart.
                    TOLItemAdd.Type = "3"

                    TOLItemAdd.Upper = TOL.Upper
                    TOLItemAdd.Lower = TOL.Lower
                    TOLItemAdd.AxisLetter = "RT"

                    ' The RT entry's nominal is the string "0", not a coordinate value.
                    TOLItemAdd.Nominal = CStr(0)
                    If TG Is Nothing Then
                        TG = New CSV_TG
                    End If
                    TG.TolItems.Add(TOLItemAdd)

                End If

                If Is_TOLItem_5 Then

                    OutputFlags.Is_TolItem_4_ERuleDimension = True

                    ' This builds the same kind of entry as the blocks above, written as an object
                    ' initializer. The D entry takes its nominal from Var1.
                    Dim TOLItemAdd As New CSV_TOL With {
                                .Type = "4", .Upper = TOL.Upper, .Lower = TOL.Lower, .AxisLetter = "D", .Nominal = Var1
                            }
                    If TG Is Nothing Then
                        TG = New CSV_TG
                    End If
                    TG.TolItems.Add(TOLItemAdd)

                End If

                If Is_TOLItem_6 Then
                    OutputFlags.Is_TolItem_4_ERuleDimension = True

                    ' The B entry also uses Var1 as its nominal. Types that select both B and L
                    ' (618, 619, 650, 651) give L the value Var2 instead.
                    Dim TOLItemAdd As New CSV_TOL With {
                                .Type = "3", .Upper = TOL.Upper, .Lower = TOL.Lower, .AxisLetter = "B", .Nominal = Var1
                            }
                    If TG Is Nothing Then
                        TG = New CSV_TG
                    End If
                    TG.TolItems.Add(TOLItemAdd)
                End If

                If Is_TOLItem_7 Then
                    OutputFlags.Is_TolItem_5_ERuleDimension = True

                    Dim TOLItemAdd As New CSV_TOL With {
                                .Type = "13", .Upper = TOL.Upper, .Lower = TOL.Lower, .AxisLetter = "L", .Nominal = Var2
                            }
                    If TG Is Nothing Then
                        TG = New CSV_TG
                    End If
                    TG.TolItems.Add(TOLItemAdd)
                End If

            ElseIf Not TG Is Nothing Then
                ' Second branch: a group already exists, so no entries are created. Each existing
                ' entry is passed to ProcessTOLItem with an empty second argument and its position
                ' in TolItems.
                For Each TolItem In TG.TolItems

                    ' IndexOf searches TolItems again for each entry, so every iteration scans the
                    ' list to find the index it passes on.
                    ProcessTOLItem(TolItem, "", TG.TolItems.IndexOf(TolItem))

                Next TolItem
            Else

                ' This test is always True here, because the earlier conditions exclude every case
                ' where TOL or TG is set. This third branch therefore builds every entry from the
                ' configured default.
                If TOL Is Nothing AndAlso TG Is Nothing Then
                    Dim Is_TOLItem_1 As Boolean = False
                    Dim Is_TOLItem_2 As Boolean = False
                    Dim Is_TOLItem_3 As Boolean = False
                    Dim Is_TOLItem_4 As Boolean = False
                    Dim Is_TOLItem_5 As Boolean = False
                    Dim Is_TOLItem_6 As Boolean = False
                    Dim Is_TOLItem_7 As Boolean = False

                    ' The type table matches the TOL branch but has no Case Else. An unsupported
                    ' type adds nothing, shows nothing and still reaches ProcessStatus = True.
                    Select Case PCDFeatureFeatureType
                        Case CType(602, PCDLRN.OBTYPE), CType(640, PCDLRN.OBTYPE),
                             CType(642, PCDLRN.OBTYPE)

                            Is_TOLItem_1 = True
                            Is_TOLItem_2 = True
                            Is_TOLItem_3 = True
                            Is_TOLItem_4 = True

                        Case CType(612, PCDLRN.OBTYPE), CType(648, PCDLRN.OBTYPE)

                            Is_TOLItem_1 = True
                            Is_TOLItem_2 = True
                            Is_TOLItem_3 = True
                            Is_TOLItem_5 = True

                        Case CType(618, PCDLRN.OBTYPE), CType(619, PCDLRN.OBTYPE), CType(650, PCDLRN.OBTYPE), CType(651, PCDLRN.OBTYPE)

                            Is_TOLItem_1 = True
                            Is_TOLItem_2 = True
                            Is_TOLItem_3 = True
                            Is_TOLItem_6 = True
                            Is_TOLItem_7 = True

                        Case CType(9235, PCDLRN.OBTYPE)
                            If Not OPR Is Nothing AndAlso Not OPR.OperationType Is Nothing Then
                                Select Case OPR.OperationType

                                    Case "SYM"

                                        Is_TOLItem_1 = True
                                        Is_TOLItem_2 = True
                                        Is_TOLItem_3 = True

                                End Select
                            End If

                    End Select

                    ' This branch sets the same flags and adds entries in the same order as the
                    ' TOL branch; only the source of the limits differs.
                    If Is_TOLItem_1 Then

                        OutputFlags.Is_TolItem_1_ERuleDimension = True
                        Dim TOLItemAdd As New CSV_TOL With {
                                    .Type = "10"
                                }

                        With TOLItemAdd
                            ' Worked example: with DimensionTolerance 0.05, Upper becomes "0.050"
                            ' and Lower becomes "-0.050". F3 always writes three decimals and uses
                            ' the current culture's decimal separator.
                            .Upper = CSVSettings.DimensionTolerance.ToString("F3")
                            ' Lower is the negated default, so the two limits have the same size
                            ' and opposite signs.
                            .Lower = (-CSVSettings.DimensionTolerance).ToString("F3")
                            ' Both markers record that these limits came from the default and not
                            ' from imported data.
                            .IsUpperFromDefaultTolerance = True
                            .IsLowerFromDefaultTolerance = True
                            .AxisLetter = "X"
                            .Nominal = X
                        End With
                        If TG Is Nothing Then
                            TG = New CSV_TG
                        End If
                        TG.TolItems.Add(TOLItemAdd)

                    End If

                    If Is_TOLItem_2 Then

                        OutputFlags.Is_TolItem_2_ERuleDimension = True
                        Dim TOLItemAdd As New CSV_TOL With {
                                    .Type = "11"
                                }

                        With TOLItemAdd
                            .Upper = CSVSettings.DimensionTolerance.ToString("F3")
                            .Lower = (-CSVSettings.DimensionTolerance).ToString("F3")
                            .IsUpperFromDefaultTolerance = True
                            .IsLowerFromDefaultTolerance = True
                            .AxisLetter = "Y"
                            .Nominal = Y
                        End With
                        If TG Is Nothing Then
                            TG = New CSV_TG
                        End If
                        TG.TolItems.Add(TOLItemAdd)

                    End If

                    If Is_TOLItem_3 Then

                        OutputFlags.Is_TolItem_3_ERuleDimension = True
                        Dim TOLItemAdd As New CSV_TOL With {
                                    .Type = "12"
                                }

                        With TOLItemAdd
                            .Upper = CSVSettings.DimensionTolerance.ToString("F3")
                            .Lower = (-CSVSettings.DimensionTolerance).ToString("F3")
                            .IsUpperFromDefaultTolerance = True
                            .IsLowerFromDefaultTolerance = True
                            .AxisLetter = "Z"
                            .Nominal = Z
                        End With
                        If TG Is Nothing Then
                            TG = New CSV_TG
                        End If
                        TG.TolItems.Add(TOLItemAdd)

                    End If

                    If Is_TOLItem_4 Then

                        OutputFlags.Is_TolItem_4_ERuleDimension = True
                        Dim TOLItemAdd As New CSV_TOL With {
                                    .Type = "3"
                                }

                        With TOLItemAdd
                            .Upper = CSVSettings.DimensionTolerance.ToString("F3")
                            .Lower = (-CSVSettings.DimensionTolerance).ToString("F3")
                            .IsUpperFromDefaultTolerance = True
                            .IsLowerFromDefaultTolerance = True
                            .AxisLetter = "RT"

                            .Nominal = CStr(0)
                        End With
                        If TG Is Nothing Then
                            TG = New CSV_TG
                        End If
                        TG.TolItems.Add(TOLItemAdd)

                    End If

                    If Is_TOLItem_5 Then

                        OutputFlags.Is_TolItem_4_ERuleDimension = True
                        Dim TOLItemAdd As New CSV_TOL
                        With TOLItemAdd
                            .Type = "4"

                            ' Entries 5 to 7 fill Upper and Lower only when they are still empty,
                            ' and set the marker only for the side that was filled. A value
                            ' already present in a new CSV_TOL would be kept and left unmarked.
                            If String.IsNullOrEmpty(.Upper) Then
                                .Upper = CSVSettings.DimensionTolerance.ToString("F3")
                                .IsUpperFromDefaultTolerance = True
                            End If
                            If String.IsNullOrEmpty(.Lower) Then
                                .Lower = (-CSVSettings.DimensionTolerance).ToString("F3")
                                .IsLowerFromDefaultTolerance = True
                            End If
                            .AxisLetter = "D"

                            .Nominal = Var1
                        End With
                        If TG Is Nothing Then
                            TG = New CSV_TG
                        End If
                        TG.TolItems.Add(TOLItemAdd)


                    End If

                    If Is_TOLItem_6 Then

                        OutputFlags.Is_TolItem_4_ERuleDimension = True
                        Dim TOLItemAdd As New CSV_TOL
                        With TOLItemAdd
                            .Type = "3"

                            If String.IsNullOrEmpty(.Upper) Then
                                .Upper = CSVSettings.DimensionTolerance.ToString("F3")
                                .IsUpperFromDefaultTolerance = True
                            End If
                            If String.IsNullOrEmpty(.Lower) Then
                                .Lower = (-CSVSettings.DimensionTolerance).ToString("F3")
                                .IsLowerFromDefaultTolerance = True
                            End If
                            .AxisLetter = "B"

                            .Nominal = Var1
                        End With
                        If TG Is Nothing Then
                            TG = New CSV_TG
                        End If
                        TG.TolItems.Add(TOLItemAdd)

                    End If

                    If Is_TOLItem_7 Then

                        OutputFlags.Is_TolItem_5_ERuleDimension = True
                        Dim TOLItemAdd As New CSV_TOL
                        With TOLItemAdd
                            ' No import lookup happens on this branch, so the default is the only
                            ' source for the L entry's limits. Its nominal is Var2.
                            .Type = "13"

                            If String.IsNullOrEmpty(.Upper) Then
                                .Upper = CSVSettings.DimensionTolerance.ToString("F3")
                                .IsUpperFromDefaultTolerance = True
                            End If
                            If String.IsNullOrEmpty(.Lower) Then
                                .Lower = (-CSVSettings.DimensionTolerance).ToString("F3")
                                .IsLowerFromDefaultTolerance = True
                            End If
                            .AxisLetter = "L"

                            .Nominal = Var2
                        End With
                        If TG Is Nothing Then
                            TG = New CSV_TG
                        End If
                        TG.TolItems.Add(TOLItemAdd)

                    End If

                    ' Reached only after every selected entry has been added without an exception.
                    ProcessStatus = True

                End If

            End If


        Catch ex As Exception
            ' The exception is shown as a warning and not rethrown, and ProcessStatus keeps its
            ' current value.
            MessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try

        Return ProcessStatus

    End Function

    ''' <summary>
    ''' Builds entries by the VALRABEX convention. It always creates fresh entries and ignores TOL
    ''' and any existing TG, so calling it twice appends a second set. D, B and L limits come from
    ''' the import dictionary when it yields a value; every other limit is the default.
    ''' </summary>
    Private Function ProcessTOLItemGM() As Boolean

        ' Set to True once the block of entries completes. It stays False if an exception is
        ' caught.
        Dim ProcessStatus As Boolean = False

        Try


            ' These flags work like the Evlelix ones, but the type table differs: 604 joins 602
            ' here, only 612 selects D, and only 618 and 619 select B and L.
            Dim Is_TOLItem_1 As Boolean = False
            Dim Is_TOLItem_2 As Boolean = False
            Dim Is_TOLItem_3 As Boolean = False
            Dim Is_TOLItem_4 As Boolean = False
            Dim Is_TOLItem_5 As Boolean = False
            Dim Is_TOLItem_6 As Boolean = False
            Dim Is_TOLItem_7 As Boolean = False

            ' There is no Case Else here. Any other type adds nothing and still returns True,
            ' including 640, 642, 648, 650, 651 and 9235, which the Evlelix convention handles.
            Select Case PCDFeatureFeatureType
                ' Worked example: for 618, flags 1, 2, 3, 6 and 7 are set. This gives X, Y and Z
                ' entries at the default limits, plus B and L entries whose limits come from the
                ' slot keys when those yield a value.
                Case CType(602, PCDLRN.OBTYPE), CType(604, PCDLRN.OBTYPE)

                    Is_TOLItem_1 = True
                    Is_TOLItem_2 = True
                    Is_TOLItem_3 = True
                    Is_TOLItem_4 = True

                Case CType(612, PCDLRN.OBTYPE)

                    Is_TOLItem_1 = True
                    Is_TOLItem_2 = True
                    Is_TOLItem_3 = True
                    Is_TOLItem_5 = True

                Case CType(618, PCDLRN.OBTYPE), CType(619, PCDLRN.OBTYPE)

                    Is_TOLItem_1 = True
                    Is_TOLItem_2 = True
                    Is_TOLItem_3 = True
                    Is_TOLItem_6 = True
                    Is_TOLItem_7 = True

            End Select

            If Is_TOLItem_1 Then

                OutputFlags.Is_TolItem_1_ERuleDimension = True
                Dim TOLItemAdd As New CSV_TOL With {
                            .Type = "10"
                        }

                With TOLItemAdd
                    .Upper = CSVSettings.DimensionTolerance.ToString("F3")
                    .Lower = (-CSVSettings.DimensionTolerance).ToString("F3")
                    .IsUpperFromDefaultTolerance = True
                    .IsLowerFromDefaultTolerance = True
                    .AxisLetter = "X"
                    ' As in the Evlelix convention, the nominal is the feature's X value.
                    .Nominal = X
                End With
                ' The group is created only when absent. An existing group is reused, so its
                ' earlier entries stay ahead of the ones added here.
                If TG Is Nothing Then
                    TG = New CSV_TG
                End If
                TG.TolItems.Add(TOLItemAdd)

            End If

            If Is_TOLItem_2 Then

                OutputFlags.Is_TolItem_2_ERuleDimension = True
                Dim TOLItemAdd As New CSV_TOL With {
                            .Type = "11"
                        }

                With TOLItemAdd
                    .Upper = CSVSettings.DimensionTolerance.ToString("F3")
                    .Lower = (-CSVSettings.DimensionTolerance).ToString("F3")
                    .IsUpperFromDefaultTolerance = True
                    .IsLowerFromDefaultTolerance = True
                    .AxisLetter = "Y"
                    .Nominal = Y
                End With
                If TG Is Nothing Then
                    TG = New CSV_TG
                End If
                TG.TolItems.Add(TOLItemAdd)

            End If

            If Is_TOLItem_3 Then

                OutputFlags.Is_TolItem_3_ERuleDimension = True
                Dim TOLItemAdd As New CSV_TOL With {
                            .Type = "12"
                        }

                With TOLItemAdd
                    .Upper = CSVSettings.DimensionTolerance.ToString("F3")
                    .Lower = (-CSVSettings.DimensionTolerance).ToString("F3")
                    .IsUpperFromDefaultTolerance = True
                    .IsLowerFromDefaultTolerance = True
                    .AxisLetter = "Z"
                    .Nominal = Z
                End With
                If TG Is Nothing Then
                    TG = New CSV_TG
                End If
                TG.TolItems.Add(TOLItemAdd)

            End If

            If Is_TOLItem_4 Then

                OutputFlags.Is_TolItem_4_ERuleDimension = True
                Dim TOLItemAdd As New CSV_TOL With {
                            .Type = "3"
                        }

                With TOLItemAdd
                    .Upper = CSVSettings.DimensionTolerance.ToString("F3")
                    .Lower = (-CSVSettings.DimensionTolerance).ToString("F3")
                    .IsUpperFromDefaultTolerance = True
                    .IsLowerFromDefaultTolerance = True
                    .AxisLetter = "RT"

                    ' The RT nominal is fixed at "0", as on the Evlelix path.
                    .Nominal = CStr(0)
                End With
                If TG Is Nothing Then
                    TG = New CSV_TG
                End If
                TG.TolItems.Add(TOLItemAdd)

            End If

            If Is_TOLItem_5 Then

                OutputFlags.Is_TolItem_4_ERuleDimension = True
                Dim TOLItemAdd As New CSV_TOL
                With TOLItemAdd
                    .Type = "4"

                    ' Only 612 reaches this block in VALRABEX, so the hole-size keys are always
                    ' read for it.
                    Select Case PCDFeatureFeatureType
                        Case CType(612, PCDLRN.OBTYPE)
                            ' If the conversion yields Nothing or an empty string, the checks
                            ' below replace only that side with the default. One imported limit
                            ' can therefore be kept while the other is defaulted.
                            .Upper = ConvertToFormattedString(ImportDictionary("MP_HOLE_SIZE_TOL_UPR"), 3)
                            .Lower = ConvertToFormattedString(ImportDictionary("MP_HOLE_SIZE_TOL_LWR"), 3)
                    End Select

                    ' Each side is checked separately. For example, if the upper key yields a
                    ' non-empty string and the lower key yields an empty one, Upper keeps the
                    ' imported text with no marker, while Lower becomes the negated default and
                    ' IsLowerFromDefaultTolerance is set.
                    If String.IsNullOrEmpty(.Upper) Then
                        .Upper = CSVSettings.DimensionTolerance.ToString("F3")
                        .IsUpperFromDefaultTolerance = True
                    End If
                    If String.IsNullOrEmpty(.Lower) Then
                        .Lower = (-CSVSettings.DimensionTolerance).ToString("F3")
                        .IsLowerFromDefaultTolerance = True
                    End If
                    .AxisLetter = "D"

                    .Nominal = Var1
                End With
                If TG Is Nothing Then
                    TG = New CSV_TG
                End If
                TG.TolItems.Add(TOLItemAdd)


            End If

            If Is_TOLItem_6 Then

                OutputFlags.Is_TolItem_4_ERuleDimension = True
                Dim TOLItemAdd As New CSV_TOL
                With TOLItemAdd
                    .Type = "3"

                    ' Only 618 and 619 set this flag, so the B entry always reads the
                    ' MP_SLOT_MIN_DIA_TOL keys.
                    Select Case PCDFeatureFeatureType
                        Case CType(618, PCDLRN.OBTYPE), CType(619, PCDLRN.OBTYPE)
                            .Upper = ConvertToFormattedString(ImportDictionary("MP_SLOT_MIN_DIA_TOL_UPR"), 3)
                            .Lower = ConvertToFormattedString(ImportDictionary("MP_SLOT_MIN_DIA_TOL_LWR"), 3)
                    End Select

                    ' Same per-side fallback as the D entry: each missing side gets the default
                    ' and its own marker.
                    If String.IsNullOrEmpty(.Upper) Then
                        .Upper = CSVSettings.DimensionTolerance.ToString("F3")
                        .IsUpperFromDefaultTolerance = True
                    End If
                    If String.IsNullOrEmpty(.Lower) Then
                        .Lower = (-CSVSettings.DimensionTolerance).ToString("F3")
                        .IsLowerFromDefaultTolerance = True
                    End If
                    .AxisLetter = "B"

                    .Nominal = Var1
                End With
                If TG Is Nothing Then
                    TG = New CSV_TG
                End If
                TG.TolItems.Add(TOLItemAdd)

            End If

            If Is_TOLItem_7 Then

                OutputFlags.Is_TolItem_5_ERuleDimension = True
                Dim TOLItemAdd As New CSV_TOL
                With TOLItemAdd
                    .Type = "13"

                    Select Case PCDFeatureFeatureType
                        ' The L entry reads the MP_SLOT_MAJOR_DIA_TOL keys and takes Var2 as its
                        ' nominal, while the B entry above uses Var1.
                        Case CType(618, PCDLRN.OBTYPE), CType(619, PCDLRN.OBTYPE)
                            .Upper = ConvertToFormattedString(ImportDictionary("MP_SLOT_MAJOR_DIA_TOL_UPR"), 3)
                            .Lower = ConvertToFormattedString(ImportDictionary("MP_SLOT_MAJOR_DIA_TOL_LWR"), 3)
                    End Select

                    If String.IsNullOrEmpty(.Upper) Then
                        .Upper = CSVSettings.DimensionTolerance.ToString("F3")
                        .IsUpperFromDefaultTolerance = True
                    End If
                    If String.IsNullOrEmpty(.Lower) Then
                        .Lower = (-CSVSettings.DimensionTolerance).ToString("F3")
                        .IsLowerFromDefaultTolerance = True
                    End If
                    .AxisLetter = "L"

                    .Nominal = Var2
                End With
                If TG Is Nothing Then
                    TG = New CSV_TG
                End If
                TG.TolItems.Add(TOLItemAdd)

            End If

            ' Also reached when the type matches no case, so True does not mean that any entry was
            ' added.
            ProcessStatus = True

        Catch ex As Exception
            ' The title carries the feature name so the failing feature can be found. As with the
            ' Evlelix path, entries added before the exception stay in TG.
            MessageBox.Show(ex.Message, $"ClsCSVFeature - ProcessTOLItemGM() - {CSVFeatureName}", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try

        Return ProcessStatus

    End Function

End Class

End Namespace
