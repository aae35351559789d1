' Turns one semicolon-separated K-field entry of a CSV feature into three typed K-field values,
' and decides which measuring axis the entry belongs to. The axis comes from the feature's
' DirectionOfCheck together with the 1-based column index the caller passes, so each instance
' stands for one level column of a feature. Errors during construction are shown in a warning box
' and swallowed, which can leave the object partly filled.
Imports Common.ProcessThePPCommands
Imports System.Xml.Serialization
Imports Common.SerializableCommentClasses
Imports System.Windows

Namespace ProcessINSFile
    <Serializable()>
    Public Class ClsKFieldsPerAxis

        Private Const ConstClassName As String = "ClsKFieldsPerAxis"

#Region "Constructors"
        Public Sub New()

        End Sub

        ''' <summary>
        ''' iCntIndex is the 1-based position of this entry among the feature's columns; an index
        ''' with no matching case below leaves AssignedToAxis as Nothing.
        ''' </summary>
        Public Sub New(ByVal _KFieldsItem As String, ByVal _CSVFeature As ClsCSVFeature, iCntIndex As Integer)
            Const ConstProcName As String = ConstClassName & " Sub New()"

            Try
                If Not String.IsNullOrEmpty(_KFieldsItem) Then
                    DefinitionInCSVFile = _KFieldsItem
                    ' Each token is matched exactly and case-sensitively, and unknown tokens are
                    ' ignored. A later token for the same field wins, so "IC;SC" leaves K2005 at
                    ' SC.
                    Dim ArrStr As String() = _KFieldsItem.Split(";")
                    For Each str As String In ArrStr
                        If Not String.IsNullOrEmpty(str) Then
                            Select Case str
                                Case "IC"
                                    K2005.Value = ENUM_K2005.IC
                                Case "SC"
                                    K2005.Value = ENUM_K2005.SC
                                Case "CC"
                                    K2005.Value = ENUM_K2005.CC
                                Case "CTQ"
                                    K2006.Value = ENUM_K2006.CTQ
                                Case "BC"
                                    K2434.Value = ENUM_K2434.BC
                            End Select
                        End If
                    Next
                End If
                ' The first column of POINT labels points at the approach direction. For additional point labels you use the DirectionOfCheck
                Select Case _CSVFeature.DirectionOfCheck
                    ' Direction A spreads three columns over X, Y and Z; a fourth column gets no
                    ' axis.
                    Case "A"
                        Select Case iCntIndex
                            Case 1
                                AssignedToAxis = "X"
                            Case 2
                                AssignedToAxis = "Y"
                            Case 3
                                AssignedToAxis = "Z"
                        End Select
                    ' Two-axis directions map their two columns in axis order: P uses X then Y, F
                    ' uses Y then Z, and S uses X then Z.
                    Case "P"
                        Select Case iCntIndex
                            Case 1
                                AssignedToAxis = "X"
                            Case 2
                                AssignedToAxis = "Y"
                        End Select
                    Case "F"
                        Select Case iCntIndex
                            Case 1
                                AssignedToAxis = "Y"
                            Case 2
                                AssignedToAxis = "Z"
                        End Select
                    Case "S"
                        Select Case iCntIndex
                            Case 1
                                AssignedToAxis = "X"
                            Case 2
                                AssignedToAxis = "Z"
                        End Select
                    ' RT is set whatever the column index is.
                    Case "V"
                        ' hier wird nur ein und derselbe Punkt verwaltet
                        AssignedToAxis = "RT"
                    ' Only the first column gets an axis here; any further column stays
                    ' unassigned.
                    Case "X", "Y", "Z", "D", "W", "L", "N"
                        Select Case iCntIndex
                            Case 1
                                If _CSVFeature.IsNewRTRuleForPointLabelActive Then
                                    AssignedToAxis = "RT"
                                Else
                                    ' es gibt Ausnahmen, z.B. IMPORT+ACLM+PH6 FILE (Point Label)
                                    AssignedToAxis = _CSVFeature.DirectionOfCheck
                                End If

                        End Select

                End Select
            Catch ex As Exception
                ' A Nothing _CSVFeature or any other failure ends up here, and K-field values
                ' already parsed are kept.
                MessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

#End Region

#Region "Property K2005"
        ''' <summary>
        ''' The K-field objects are created together with the instance, so the constructor writes
        ''' their Value without a null check.
        ''' </summary>
        Public Property K2005 As New oK2005
#End Region

#Region "Property K2006"
        Public Property K2006 As New oK2006
#End Region

#Region "Property K2434"
        Public Property K2434 As New oK2434
#End Region

#Region "Property DefinitionInCSVFile"
        Public Property DefinitionInCSVFile As String

#End Region

#Region "Property Tol"
        ''' <summary>
        ''' Neither constructor sets this.
        ''' </summary>
        Public Property Tol As CSV_TOL
#End Region

#Region "Property AssignedToAxis"
        Public Property AssignedToAxis As String

#End Region

    End Class
End Namespace
