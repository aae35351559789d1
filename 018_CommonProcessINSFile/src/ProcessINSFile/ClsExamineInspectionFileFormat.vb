Imports System.Windows
Imports Common.CommonEnumerations
Imports Common.BasisKlassen

Namespace ProcessINSFile
    Public Class ClsExamineInspectionFileFormat

        Private Const ConstClassName As String = "ClsExamineInspectionFileFormat"
        ''' <summary>
        ''' Holds the caller's list rather than a copy. It is read only by FindInspectionFileType.
        ''' </summary>
        Private CSVFileLineList As List(Of String)

        Public ReadOnly Property InspectionFileType As ENUM_CSVFILE_TYPE

        Public Sub New()

        End Sub

        ''' <summary>
        ''' _HeaderLinesCount is passed straight through, so the caller sees the count chosen by the
        ''' matching branch. If no branch sets it, the caller's own value is left unchanged.
        ''' </summary>
        Public Sub New(_CSVFileLineList As List(Of String), ByRef _HeaderLinesCount As Integer)
            Const NameOfSub As String = ConstClassName & " Sub New()"
            Try

                CSVFileLineList = _CSVFileLineList
                _InspectionFileType = FindInspectionFileType(_HeaderLinesCount)

            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOfSub, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


        Private Function FindInspectionFileType(ByRef _HeaderLinesCount As Integer) As ENUM_CSVFILE_TYPE

            ' Sets the enum's default value. This is returned when nothing matches, and also when
            ' an exception is caught.
            FindInspectionFileType = Nothing

            Dim NameOfSub As String = $"{ConstClassName} {NameOf(FindInspectionFileType)}"

            Try

                '1. Check for Maplist datei (maybe thhes files will not work)
                If CSVFileLineList(0).StartsWith("MAP") Then
                    ' Every MAP file gets ten header lines, whichever of the three MAP results is
                    ' returned.
                    _HeaderLinesCount = 10
                    ' The Count guard keeps short MAP files from throwing here, so they go on to
                    ' the GEO_MELBEREN check.
                    If CSVFileLineList.Count > 13 AndAlso CSVFileLineList(13).StartsWith("VER") AndAlso CSVFileLineList(13).Contains("MTA") Then
                        'return MTA (ENUM_CSVFILE_TYPE.MTA)
                        Return ENUM_CSVFILE_TYPE.MTA
                    ElseIf CSVFileLineList(0).Contains("GEO_MELBEREN") Then
                        Return ENUM_CSVFILE_TYPE.MTA
                    Else
                        Return ENUM_CSVFILE_TYPE.MAPLIST
                    End If
                End If



                ' A) default Inspection File ( IXVIVAN )
                '       Ordnerstrucktur Lanromex

                Dim isDefaultINSFile As Boolean = False
                Dim isLanromexFile As Boolean = False

                ' The default-layout flag makes the Part-No / Assy scan below run. The Lanromex
                ' flag only changes which result that scan returns.
                If CSVFileLineList(0).StartsWith("Program-Model:") Then
                    isDefaultINSFile = True
                End If

                ' This first line marks the Lanromex variant of the default layout.
                If CSVFileLineList(0).StartsWith("Data of Measuring Points") Then
                    isDefaultINSFile = True
                    isLanromexFile = True
                End If
                ' C.1) Lanromex Inspection File MMT  (MMT-Datei)

                ' C.2) INS.CSV (Lanromex) 
                '   Header

                Dim q1 As String



                If isDefaultINSFile = True Then
                    ' Reads indexes 1 through 10, so the list must hold at least eleven lines. A
                    ' shorter list throws, and the Catch turns that into a message box and the
                    ' default type.
                    For i = 1 To 10
                        q1 = CSVFileLineList(i)
                        ' Part-No is tested before Assy on each line. The first line in 1 to 10
                        ' that holds either marker decides both the type and the header count.
                        If q1.Contains("Part-No:") Then
                            If isLanromexFile Then
                                _HeaderLinesCount = 11
                                Return ENUM_CSVFILE_TYPE.LANROMEX_MMT
                            Else
                                _HeaderLinesCount = 9
                                Return ENUM_CSVFILE_TYPE.INS_PLCS
                            End If
                        End If

                        If q1.Contains("Assy No") OrElse q1.Contains("Assy-No") Then
                            If isLanromexFile = True Then
                                _HeaderLinesCount = 10
                                Return ENUM_CSVFILE_TYPE.FORDINSCSV
                            Else
                                _HeaderLinesCount = 8
                                Return ENUM_CSVFILE_TYPE.INSCSV
                            End If
                        End If
                    Next
                End If

                ' Finds MTU files by their first comma field. It is reached only when no earlier
                ' rule returned.
                Dim propertiesList As String() = {"PT", "BPT", "SLT", "CIR", "SPH", "CYL", "CON", "PLN", "LN", "Hex", "ELL", "UDF", "ANG", "DIST", "SET"}
                Dim activeProperties As List(Of String) = propertiesList.ToList()

                For i = 1 To 10

                    Dim Linien = CSVFileLineList(i).Split(","c)
                    Dim splitLength As Integer = Linien.Length

                    ' Lines without a comma give a one-element array and are skipped.
                    If Linien.Length > 1 Then

                        ' Compares case-insensitively. For example, "hex,1,2" becomes "HEX", which
                        ' matches "Hex", and "CIR,12.5" matches "CIR". The list has no duplicates,
                        ' so SingleOrDefault cannot throw.
                        Dim foundValue As String = propertiesList.Where(Function(x) String.Equals(x.ToUpper(), Linien(0).ToUpper())).SingleOrDefault()

                        If foundValue IsNot Nothing Then
                            ' This path leaves _HeaderLinesCount at whatever value the caller
                            ' passed in.
                            Return ENUM_CSVFILE_TYPE.MTU

                        End If
                    End If
                Next

            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOfSub, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function

    End Class


End Namespace
