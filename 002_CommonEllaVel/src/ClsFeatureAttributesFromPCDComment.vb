' Collects the export values for one PCDLRN feature command in a string dictionary and joins them
' into a semicolon-separated line. The constructor seeds the dictionary with each column name from
' IXVIVANIppExportColumnsFromComment and fills values parsed from the feature's comment lines.
' GetValueLineForIXVIVANIppFeature then reads the feature's point data through PCDLRN, adds origin
' coordinates for columns still missing, and emits the values in IXVIVANIppExportColumns order.
' The dictionary and MeasPointData live on the instance, so comment values only appear if the list
' constructor ran before the line is built.
Imports System.Diagnostics
Imports System.Math
Imports System.Windows
Imports System.Windows.MessageBox
Imports PCDLRN
Imports Common.EllaVel.IXVIVANIppExport

Public Class ClsFeatureAttributesFromPCDComment


#Region "Fields"
    Const LENGTH As Integer = 20
    ''' <summary>
    ''' Number of decimal places the origin coordinates are rounded to when they are added to the
    ''' dictionary.
    ''' </summary>
    Const DECIMALS As Integer = 6


    ''' <summary>
    ''' Keys are column names; a value stays String.Empty until a comment line or an origin
    ''' coordinate supplies it.
    ''' </summary>
    Protected _FeatureAttributeDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)          ' Bsp.: "IPE.Tetra2.Ausbreitung.Ist.Rad" , "17,09[°]"
    Protected _MeasPointData As PCDLRN.PointData = New PCDLRN.PointData         ' 1ter Punkt aus PCD - z.B. Verkettung

#End Region    'Fields

#Region "Constructor"

    Public Sub New()

    End Sub

    Public Sub New(ByVal FeatureCommentList As List(Of String))

        Try
            Dim _FeatureLabelIndicator As String = IXVIVANIppFeatureLabelIndicator

            ' A duplicate column name makes Add throw, which the handler below turns into a
            ' message box and leaves the dictionary only partly seeded.
            For Each _IXVIVANIppExportColumn As String In IXVIVANIppExportColumnsFromComment
                FeatureAttributeDictionary.Add(_IXVIVANIppExportColumn, String.Empty)
            Next

            For Each _commentItem In FeatureCommentList
                Dim _commentItemArray As String() = _commentItem.Split(":"c)
                ' Only items with exactly two colons are used, e.g. "x : Col : 17,09" gives key
                ' "Col" and value "17,09"; an item whose value itself contains a colon splits into
                ' more parts and is ignored.
                If _commentItemArray.Length = 3 Then
                    Dim _featInfo As String = _commentItemArray(1).Trim
                    Dim _featValue As String = _commentItemArray(2).Trim
                    For Each _IXVIVANIppExportColumn As String In IXVIVANIppExportColumnsFromComment
                        ' The match is exact and case-sensitive, and a later comment item with the
                        ' same key overwrites an earlier one.
                        If String.Equals(_IXVIVANIppExportColumn, _featInfo) Then
                            FeatureAttributeDictionary(_IXVIVANIppExportColumn) = _featValue
                            Exit For
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsIXVIVANAttributes - New()", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try

    End Sub


#End Region    'Constructor

#Region "Properties"

    Public Property FeatureAttributeDictionary() As Dictionary(Of String, String)
        Get
            Return _FeatureAttributeDictionary
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _FeatureAttributeDictionary = value
        End Set
    End Property


    Public Property MeasPointData() As PointData
        Get
            Return _MeasPointData
        End Get
        Set(ByVal value As PointData)
            _MeasPointData = value
        End Set
    End Property


#End Region    'Properties

#Region "Methods"


    ''' <summary>
    ''' Returns the values in IXVIVANIppExportColumns order, or an empty string when any step
    ''' throws.
    ''' </summary>
    Public Function GetValueLineForIXVIVANIppFeature(ByVal cmd As PCDLRN.Command) As String

        Dim _FeatureValueLine As String = String.Empty

        Try
            Dim cmds As PCDLRN.Commands = cmd.Parent
            cmds.InsertionPointAfter(cmd)

            ' Fills MeasPointData for this feature, passing the ID of the command list's current
            ' alignment.
            cmd.FeatureCommand.GetData(MeasPointData,
                 CType(0, FDATA_TYPES), CType(3, FDATA_DATASET),
                 CType(13, FDATA_COORDSYS), CType(cmds.CurrentAlignment, PCDLRN.Command).ID,
                 CType(0, ENUM_PLANE_TYPE))


            For Each IXVIVANIppColumn In IXVIVANIppExportColumns
                ' Only absent columns are filled, so values from comments win, and a second call
                ' on the same instance keeps the origin added by the first.
                If Not FeatureAttributeDictionary.ContainsKey(IXVIVANIppColumn) Then

                    Select Case IXVIVANIppColumn
                        Case "IPE.Origin.X"
                            ' Forces a comma decimal separator whatever the culture, e.g.
                            ' 12.3456789 rounds to 12.345679 and becomes "12,345679".
                            FeatureAttributeDictionary.Add(IXVIVANIppColumn, Round(MeasPointData.X, DECIMALS).ToString.Replace("."c, ","c))
                        Case "IPE.Origin.Y"
                            FeatureAttributeDictionary.Add(IXVIVANIppColumn, Round(MeasPointData.Y, DECIMALS).ToString.Replace("."c, ","c))
                        Case "IPE.Origin.Z"
                            FeatureAttributeDictionary.Add(IXVIVANIppColumn, Round(MeasPointData.Z, DECIMALS).ToString.Replace("."c, ","c))
                    End Select


                End If
            Next

            Dim FeatureDataList As New List(Of String)

            ' An export column that was neither seeded from comments nor is one of the three
            ' origin columns makes this indexer throw, so the catch below leaves the line empty.
            For Each IXVIVANIppColumn In IXVIVANIppExportColumns
                Dim FeatureValue = FeatureAttributeDictionary(IXVIVANIppColumn)
                FeatureDataList.Add(FeatureValue)
            Next
            FeatureAttributeDictionary.ToString()
            FeatureDataList.ToArray()
            _FeatureValueLine = String.Join(Of String)(";"c, FeatureDataList)
            Trace.WriteLine(_FeatureValueLine)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Class ClsFeatureAttributesFromPCDComment - GetValueLineForIXVIVANIppFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return _FeatureValueLine
    End Function

#End Region    'Methods


End Class
