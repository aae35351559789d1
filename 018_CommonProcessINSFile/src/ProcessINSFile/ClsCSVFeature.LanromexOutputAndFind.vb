' Turns one CSV feature into dimension records in an inspection plan command list, and also
' provides lookup and number-parsing helpers. The axes each record carries depend on the feature's
' measuring task, its direction-of-check code and the configured area. Every added record is named
' "LAGE" plus a counter that the caller passes by reference; the counter is raised after each
' addition. The name lookup runs List.Find with a predicate that reads its key from a shared
' field, so that field must be set just before the search. Both parsers accept a comma or a period
' as the decimal separator and report failures in a message box instead of throwing.
Imports System.ComponentModel
Imports System.Globalization

Imports CommonDataStorage

Imports PCDLRN

Imports System.Windows
Imports System.Windows.Automation

Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.IPPDMS.CommonDeclarations.MeasuringTask
Imports Common.Math
Imports Common.SerializableCommentClasses

Imports IPDModul
Imports Common.ProcessIPDFile

Imports System.Windows.Documents
Imports Common.ProcessThePPCommands
Imports Common.Localization




Namespace ProcessINSFile
    Partial Public Class ClsCSVFeature
        Implements ICloneable
        Implements INotifyPropertyChanged
        Implements ICSVFeature

#Region "Properties"
#End Region


        ''' <summary>
        ''' Appends at most one EMSIPlanDimensionLOCATION to IPCmds.IPCommands per call. iDim is
        ''' ByRef so successive calls keep numbering; for example, a caller starting at 1 gets
        ''' LAGE1, LAGE2 and so on. A call that adds nothing leaves iDim unchanged. The third,
        ''' fourth and fifth constructor arguments take the X, Y and Z axes; single-letter axes and
        ''' the surface-vector axis go into the sixteenth or seventeenth argument, depending on the
        ''' branch.
        ''' </summary>
        Private Sub AugabeSteuerungLanromex(ByRef IPCmds As EMSIPlan,
                                        ByVal CSVFeat As ClsCSVFeature,
                                        ByRef iDim As Integer)



            '************************************************************************************************************
            'Param:
            '************************************************************************************************************
            Dim sMaxTol As String = Parent.CSVSettings.DimensionTolerance
            ' The lower limit is the negated tolerance, so the band is symmetric: a tolerance of
            ' 0.5 gives the limits 0.5 and -0.5. Every axis built below uses this same pair.
            Dim sMinTol As String = -Parent.CSVSettings.DimensionTolerance
            ' The axis name for surface-vector checks comes from the settings rather than a fixed
            ' letter, so the records follow whatever axis is configured there.
            Dim sVectorAxis As String = Parent.CSVSettings.DimensionAxisForSurfaceVector


            ' The tasks in this list are settled entirely by the nested Select and then leave
            ' through Exit Sub. Only other tasks reach the direction-only Select further down.
            Select Case CSVFeat.MeasuringTask
                Case "F", "G", "M", "N", "T"
                    ' "F" here is a direction code, separate from the measuring-task "F" above. A
                    ' direction code not listed in this nested Select adds no record, and the
                    ' method still exits.
                    Select Case CSVFeat.DirectionOfCheck
                        Case "V"
                            '********************************************************************************************************
                            'Where Startet Checking
                            '********************************************************************************************************

                            Dim Axis As EMSIPlanDimensionAxis
                            Dim Location As EMSIPlanDimensionLOCATION
                            ' If the area setting is neither FERTIGUNG nor PRODUKTION, no record
                            ' is added and iDim stays the same.
                            Select Case Parent.CSVSettings.Bereich
                                Case oCSVSettings.ENUM_BEREICH.FERTIGUNG
                                    ' For FERTIGUNG the vector axis goes into the seventeenth
                                    ' constructor argument.
                                    Axis = New EMSIPlanDimensionAxis(sVectorAxis, sMaxTol, sMinTol) 'Z
                                    Location = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Axis, Nothing) 'Den Datensatz aufnehmen

                                    IPCmds.IPCommands.Add(Location)
                                    iDim += 1

                                Case oCSVSettings.ENUM_BEREICH.PRODUKTION
                                    ' For PRODUKTION the same vector axis goes into the sixteenth
                                    ' argument instead, so the area decides which slot carries it.
                                    Axis = New EMSIPlanDimensionAxis(sVectorAxis, sMaxTol, sMinTol) 'X,Y,Z
                                    Location = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Axis, Nothing, Nothing) 'Den Datensatz aufnehmen

                                    IPCmds.IPCommands.Add(Location)
                                    iDim += 1

                            End Select

                        ' Every one of these codes gives the same record within an area. The
                        ' letter itself does not pick the axes here, unlike in the direction-only
                        ' Select below.
                        Case "X", "Y", "Z", "P", "F", "S", "E"
                            '********************************************************************************************************
                            'Punktlage und Name
                            '********************************************************************************************************

                            Select Case Parent.CSVSettings.Bereich
                                Case oCSVSettings.ENUM_BEREICH.FERTIGUNG
                                    ' Same layout as the "V" branch for FERTIGUNG: only the
                                    ' configured vector axis, in the seventeenth argument.
                                    Dim Vektor As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis(sVectorAxis, sMaxTol, sMinTol)
                                    Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Vektor, Nothing) 'Den Datensatz aufnehmen

                                    IPCmds.IPCommands.Add(Location)
                                    iDim += 1

                                Case oCSVSettings.ENUM_BEREICH.PRODUKTION
                                    ' For PRODUKTION the record gets all three coordinate axes
                                    ' plus the vector axis in the sixteenth argument, whichever of
                                    ' these letters was given.
                                    Dim X As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("X", sMaxTol, sMinTol)
                                    Dim Y As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("Y", sMaxTol, sMinTol)
                                    Dim Z As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("Z", sMaxTol, sMinTol)
                                    Dim Vektor As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis(sVectorAxis, sMaxTol, sMinTol) 'X,Y,Z
                                    Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, X, Y, Z, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Vektor, Nothing, Nothing) 'Den Datensatz aufnehmen

                                    IPCmds.IPCommands.Add(Location)
                                    iDim += 1

                            End Select
                        ' Diameter, angle and length checks ignore the area setting. Each builds
                        ' one axis named after its letter and places it in the seventeenth
                        ' argument.
                        Case "D"
                            '********************************************************************************************************
                            'Durchmesser
                            '********************************************************************************************************
                            'D  ... Durchm Messen

                            Dim D As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("D", sMaxTol, sMinTol)


                            Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, D, Nothing) 'Den Datensatz aufnehmen

                            IPCmds.IPCommands.Add(Location)
                            iDim += 1

                        ' Same pattern as "D", but the axis is named "W".
                        Case "W"
                            '********************************************************************************************************
                            'Winkel
                            '********************************************************************************************************


                            'Daten zuweisen.
                            'W  ... Winkel
                            Dim Winkel As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("W", sMaxTol, sMinTol)

                            Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Winkel, Nothing) 'Den Datensatz aufnehmen

                            IPCmds.IPCommands.Add(Location)
                            iDim += 1
                        ' Same pattern as "D", but the axis is named "L".
                        Case "L"
                            '********************************************************************************************************
                            'Maß
                            '********************************************************************************************************

                            Dim Length As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("L", sMaxTol, sMinTol)
                            Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Length, Nothing) 'Den Datensatz aufnehmen

                            IPCmds.IPCommands.Add(Location)
                            iDim += 1

                    End Select
                    ' Needed so a feature with one of these tasks is not processed a second time
                    ' by the Select below, which would add a second record and advance iDim twice.
                    Exit Sub
            End Select


            ' Reached only for measuring tasks outside the list above. Here the direction code
            ' alone chooses the coordinate axes. An unknown code, including an empty one, adds
            ' nothing.
            Select Case CSVFeat.DirectionOfCheck
                Case "X"
                    '********************************************************************************************************
                    'Punktlage und Name
                    '********************************************************************************************************
                    Dim X As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("X", sMaxTol, sMinTol)
                    ' A single X axis in the third argument; the other slots stay empty.
                    Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, X, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'Den Datensatz aufnehmen

                    IPCmds.IPCommands.Add(Location)
                    iDim += 1

                Case "Y"
                    ' A single Y axis in the fourth argument.
                    Dim Y As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("Y", sMaxTol, sMinTol)
                    Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, Nothing, Y, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'Den Datensatz aufnehmen

                    IPCmds.IPCommands.Add(Location)
                    iDim += 1

                Case "Z"
                    ' A single Z axis in the fifth argument.
                    Dim Z As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("Z", sMaxTol, sMinTol)
                    Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, Nothing, Nothing, Z, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'Den Datensatz aufnehmen

                    IPCmds.IPCommands.Add(Location)
                    iDim += 1

                ' "P" pairs X and Y. For example, with iDim at 3 this adds LAGE3 carrying X and Y,
                ' and iDim becomes 4.
                Case "P"
                    Dim X As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("X", sMaxTol, sMinTol)
                    Dim Y As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("Y", sMaxTol, sMinTol)
                    Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, X, Y, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'Den Datensatz aufnehmen

                    IPCmds.IPCommands.Add(Location)
                    iDim += 1

                Case "F"
                    ' "F" pairs Y and Z in the fourth and fifth arguments.
                    Dim Y As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("Y", sMaxTol, sMinTol)
                    Dim Z As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("Z", sMaxTol, sMinTol)
                    Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, Nothing, Y, Z, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'Den Datensatz aufnehmen

                    IPCmds.IPCommands.Add(Location)
                    iDim += 1

                Case "S"
                    ' "S" pairs X and Z, leaving the Y slot empty.
                    Dim X As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("X", sMaxTol, sMinTol)
                    Dim Z As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("Z", sMaxTol, sMinTol)
                    Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, X, Nothing, Z, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'Den Datensatz aufnehmen

                    IPCmds.IPCommands.Add(Location)
                    iDim += 1

                Case "E"
                    ' Unlike the matching case in the first Select, PRODUKTION here gives X, Y and
                    ' Z without a vector axis. Any area other than the two listed adds nothing.
                    Select Case Parent.CSVSettings.Bereich
                        Case oCSVSettings.ENUM_BEREICH.FERTIGUNG
                            Dim Vektor As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis(sVectorAxis, sMaxTol, sMinTol)
                            Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Vektor, Nothing) 'Den Datensatz aufnehmen

                            IPCmds.IPCommands.Add(Location)
                            iDim += 1

                        Case oCSVSettings.ENUM_BEREICH.PRODUKTION
                            Dim X As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("X", sMaxTol, sMinTol)
                            Dim Y As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("Y", sMaxTol, sMinTol)
                            Dim Z As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("Z", sMaxTol, sMinTol)
                            Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, X, Y, Z, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'Den Datensatz aufnehmen

                            IPCmds.IPCommands.Add(Location)
                            iDim += 1
                    End Select

                Case "V"
                    ' Here "V" does not consult the area and always puts the vector axis in the
                    ' seventeenth argument. This matches only the FERTIGUNG form of the first
                    ' Select.
                    Dim Axis As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis(sVectorAxis, sMaxTol, sMinTol)
                    Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Axis, Nothing) 'Den Datensatz aufnehmen

                    IPCmds.IPCommands.Add(Location)
                    iDim += 1

                Case "D"
                    '********************************************************************************************************
                    'Durchmesser
                    '********************************************************************************************************
                    'D  ... Durchm Messen
                    Dim D As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("D", sMaxTol, sMinTol)
                    ' Identical to the diameter record built for the listed measuring tasks.
                    Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, D, Nothing) 'Den Datensatz aufnehmen

                    IPCmds.IPCommands.Add(Location)
                    iDim += 1

                Case "W"
                    '********************************************************************************************************
                    'Winkel
                    '********************************************************************************************************
                    'Daten zuweisen.
                    'W  ... Winkel
                    Dim Winkel As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("W", sMaxTol, sMinTol)
                    ' Identical to the angle record built for the listed measuring tasks.
                    Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Winkel, Nothing) 'Den Datensatz aufnehmen

                    IPCmds.IPCommands.Add(Location)
                    iDim += 1
                Case "L"
                    '********************************************************************************************************
                    'Maß
                    '********************************************************************************************************
                    Dim Length As EMSIPlanDimensionAxis = New EMSIPlanDimensionAxis("L", sMaxTol, sMinTol)
                    ' Identical to the length record built for the listed measuring tasks.
                    Dim Location As EMSIPlanDimensionLOCATION = New EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Length, Nothing) 'Den Datensatz aufnehmen

                    IPCmds.IPCommands.Add(Location)
                    iDim += 1
            End Select


        End Sub


        ''' <summary>
        ''' Invertiert einen String der einen IJK [[-]#.#######] Vektorkomponenten Wert beinhaltet z.B.: -0.1212121
        ''' </summary>
        ''' <param name="sIJK"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function Get_FlippedIJKComponent(ByRef sIJK As String) As String

            ' Stays empty unless the parse succeeds, so a failure returns "".
            Dim sStr As String = ""

            Try

                ' With VB string equality, Nothing also matches String.Empty, so both Nothing and
                ' "" come back unchanged without parsing.
                If sIJK = String.Empty Then
                    sStr = sIJK
                    Return sStr
                End If
                ' The comma becomes a period before the invariant parse, so "-0,1212121" returns
                ' "0.1212121". The result is rounded to seven decimals, so "0.12345678" returns
                ' "-0.1234568". A string with a thousands separator, such as "1,234.5", turns into
                ' "1.234.5" and fails. Although sIJK is ByRef, it is never modified.
                sStr = String.Format(CultureInfo.InvariantCulture, "{0:0.0000000}", -Double.Parse(sIJK.Replace(",", "."), CultureInfo.InvariantCulture))

            Catch ex As Exception

                ' Parse errors are shown to the user and not rethrown. The caller then receives ""
                ' and cannot tell it apart from an empty input.
                MessageBox.Show(ex.Message, "Get_FlippedIJKComponent", MessageBoxButton.OK, MessageBoxImage.Exclamation)

            End Try

            Return sStr

        End Function

        ''' <summary>
        ''' Returns the first feature whose CSVFeatureName equals ID, or Nothing if there is none. A
        ''' Nothing list, or a Nothing element reached by the predicate, raises an exception; it is
        ''' caught below, and the method also returns Nothing.
        ''' </summary>
        Public Shared Function FindByID(ByVal ID As String, ByVal ListOfCSV As List(Of ClsCSVFeature)) As ClsCSVFeature
            Dim CSVFeatToFind As ClsCSVFeature = Nothing

            Try


                ' Find is a shared predicate with no parameter for the key, so the key must be
                ' placed in the shared field before List.Find calls it.
                i_IDToFind = ID
                ' List.Find calls the predicate on each element in order and stops at the first
                ' True.
                CSVFeatToFind = ListOfCSV.Find(AddressOf Find)


            Catch ex As Exception
                ' The error is only shown in a message box; CSVFeatToFind remains Nothing.
                MessageBox.Show(ex.Message, "ClsCSVFeature - FindByID()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

            ' Nothing here means either no match or a failed search.
            Return CSVFeatToFind
        End Function

        Public Shared Function Find(ByVal locCSV As ClsCSVFeature) As Boolean
            ' Exact string comparison against the key set by FindByID. Because VB string equality
            ' treats Nothing as "", a feature with no name matches an empty ID.
            If locCSV.CSVFeatureName = i_IDToFind Then
                Return True
            Else
                Return False
            End If

        End Function


        ''' <summary>
        ''' Converts String to Double
        ''' </summary>
        ''' <param name="sValue">sValue As String</param>
        ''' <returns>Double</returns>
        ''' <remarks></remarks>
        Private Function ConvertToDouble(ByVal sValue As String) As Double

            ' Zero is both the result for empty input and the fallback when parsing fails.
            Dim dRet As Double = 0

            Try

                ' Nothing and "" give 0 without parsing.
                If String.IsNullOrEmpty(sValue) Then
                    dRet = 0
                    ' Exit Function returns the function's implicit return value rather than dRet,
                    ' but both are 0 at this point, so the result is the same.
                    Exit Function
                End If

                ' Lets comma-decimal input such as "3,5" parse as 3.5. A value that also uses a
                ' comma as a thousands separator then ends up with two periods and fails.
                sValue = sValue.Replace(","c, "."c)

                ' The en-US number format fixes the period as the decimal separator, so the result
                ' does not depend on the machine's culture.
                dRet = Convert.ToDouble(sValue, CultureInfo.GetCultureInfo("en-US").NumberFormat)

            Catch ex As Exception

                ' The feature name is appended so the user can see which feature held the bad
                ' value. Execution continues and the method returns 0.
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeatureName, "ClsCSVFeature - ConvertToDouble()")


            End Try

            ' A returned 0 can mean a real zero, empty input or a parse failure.
            Return dRet

        End Function


    End Class






End Namespace
