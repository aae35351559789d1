' Reads the feature names that fill the level, rotate and origin slots of a PCDLRN 3-2-1 alignment
' command and keeps one o321AlignmentFeature per distinct name, tagged with the role or roles it
' fills. UpdateTheRPSAlignmentCommand later looks up such an entry by its original name and writes
' a replacement name into every slot its role flags record, so construction must come first and
' the flags are the only link back to the slots. The namespace also holds small serializable
' carriers: unsupported CSV lines, symmetry point groups, attached part programs and dimension
' axis lists, plus a string converter. Errors are shown in a message box and swallowed, so callers
' get default values or partly filled objects rather than exceptions.
Imports System.ComponentModel
Imports System.Windows
Imports System.Xml.Serialization
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.PCDWrapper
Imports Common.Principal
Imports Common.ProcessIPDFile
Imports Common.ProcessThePPCommands
Imports PCDLRN

Namespace ProcessINSFile
    ''' <summary>
    ''' Wraps one alignment command and the features named in its slots; the list is filled once by
    ''' the constructor and is not re-read from the command afterwards.
    ''' </summary>
    <Serializable()>
    Public Class Cls321Alignment

#Region "Definitions"

        Private Const ConstClassName As String = "Cls321Alignment"

        Private _AlignmentLabel As Common.PCDWrapper.SharedClasses.ClsAlignmentLabel
        Private _ID As String
        Private _IsPointUsedInIteratAlgn As Boolean
        ''' <summary>
        ''' One entry per distinct feature name found in the slots, in slot order: level 1 to 3,
        ''' rotate 1 to 2, then origin.
        ''' </summary>
        Private _FeaturesIn321Alignment As New List(Of o321AlignmentFeature)
        Private _Cmd321Align As PCDLRN.Command

#End Region


#Region "New"

        ''' <summary>
        ''' ID is taken from Cmd before Cmd.Next() is called, while the command stored and read
        ''' below is the object as it is after Next(), so these three steps must keep their order.
        ''' </summary>
        Public Sub New(ByRef Cmd As PCDLRN.Command, _
                             Optional ByVal _AlignmentLabel As Common.PCDWrapper.SharedClasses.ClsAlignmentLabel = Nothing)
            Dim strFunctionName As String = "Cls321Alignment.New()"

            Try

                Me.ID = Cmd.ID
                Me.AlignmentLabel = _AlignmentLabel
                Cmd.Next()
                Me._Cmd321Align = Cmd


                ' Find the TA Field, evaluate it
                Dim myGrid = Me._Cmd321Align.AlignmentCommand
                Dim sText As String
                Dim aFeature As o321AlignmentFeature


                ' Each slot is read the same way: empty text makes no entry; a name already in the
                ' list reuses that entry and only adds a role flag. Example: level slot 1 "PLN1",
                ' rotate slot 1 "LIN1", origin slot "LIN1" gives two entries, PLN1 with
                ' LEVEL_FEAT1 and LIN1 with ROTATE_FEAT1 and ORIGIN_FEAT, while LIN1 keeps
                ' FieldType and Index from the rotate slot where it was first seen.
                sText = Me._Cmd321Align.GetText(CType(4, PCDLRN.ENUM_FIELD_TYPES), 1)
                If Not String.IsNullOrEmpty(sText) Then
                    aFeature = Me.FindFeatureIn321AlignmentByName(sText, Me.FeaturesIn321Alignment)
                    If aFeature Is Nothing Then
                        aFeature = New o321AlignmentFeature(sID:=sText, FieldType:=CType(4, PCDLRN.ENUM_FIELD_TYPES), Index:=1, _WKSAlignment:=Me)
                        Me.FeaturesIn321Alignment.Add(aFeature)
                    End If
                    aFeature.IsLevelFeature = o321AlignmentFeature.IS_LEVEL_FEATURE.LEVEL_FEAT1
                End If
                ' If the same name already sat in level slot 1, this overwrites its level flag
                ' with LEVEL_FEAT2, so only the last level slot holding a name is remembered.
                sText = Me._Cmd321Align.GetText(CType(4, PCDLRN.ENUM_FIELD_TYPES), 2)
                If Not String.IsNullOrEmpty(sText) Then
                    aFeature = Me.FindFeatureIn321AlignmentByName(sText, Me.FeaturesIn321Alignment)
                    If aFeature Is Nothing Then
                        aFeature = New o321AlignmentFeature(sID:=sText, FieldType:=CType(4, PCDLRN.ENUM_FIELD_TYPES), Index:=2, _WKSAlignment:=Me)
                        Me.FeaturesIn321Alignment.Add(aFeature)
                    End If
                    aFeature.IsLevelFeature = o321AlignmentFeature.IS_LEVEL_FEATURE.LEVEL_FEAT2
                End If
                sText = Me._Cmd321Align.GetText(CType(4, PCDLRN.ENUM_FIELD_TYPES), 3)
                If Not String.IsNullOrEmpty(sText) Then
                    aFeature = Me.FindFeatureIn321AlignmentByName(sText, Me.FeaturesIn321Alignment)
                    If aFeature Is Nothing Then
                        aFeature = New o321AlignmentFeature(sID:=sText, FieldType:=CType(4, PCDLRN.ENUM_FIELD_TYPES), Index:=3, _WKSAlignment:=Me)
                        Me.FeaturesIn321Alignment.Add(aFeature)
                    End If
                    aFeature.IsLevelFeature = o321AlignmentFeature.IS_LEVEL_FEATURE.LEVEL_FEAT3
                End If
                ' Rotate slots use field type 5 and indices 1 and 2; a name also used as a level
                ' feature keeps its level flag and gains a rotate flag.
                sText = Me._Cmd321Align.GetText(CType(5, PCDLRN.ENUM_FIELD_TYPES), 1)
                If Not String.IsNullOrEmpty(sText) Then
                    aFeature = Me.FindFeatureIn321AlignmentByName(sText, Me.FeaturesIn321Alignment)
                    If aFeature Is Nothing Then
                        aFeature = New o321AlignmentFeature(sID:=sText, FieldType:=CType(5, PCDLRN.ENUM_FIELD_TYPES), Index:=1, _WKSAlignment:=Me)
                        Me.FeaturesIn321Alignment.Add(aFeature)
                    End If
                    aFeature.IsRotateFeature = o321AlignmentFeature.IS_ROTATE_FEATURE.ROTATE_FEAT1
                End If
                sText = Me._Cmd321Align.GetText(CType(5, PCDLRN.ENUM_FIELD_TYPES), 2)
                If Not String.IsNullOrEmpty(sText) Then
                    aFeature = Me.FindFeatureIn321AlignmentByName(sText, Me.FeaturesIn321Alignment)
                    If aFeature Is Nothing Then
                        aFeature = New o321AlignmentFeature(sID:=sText, FieldType:=CType(5, PCDLRN.ENUM_FIELD_TYPES), Index:=2, _WKSAlignment:=Me)
                        Me.FeaturesIn321Alignment.Add(aFeature)
                    End If
                    aFeature.IsRotateFeature = o321AlignmentFeature.IS_ROTATE_FEATURE.ROTATE_FEAT2
                End If
                ' The origin slot is field type 6, index 1.
                sText = Me._Cmd321Align.GetText(CType(6, PCDLRN.ENUM_FIELD_TYPES), 1)
                If Not String.IsNullOrEmpty(sText) Then
                    aFeature = Me.FindFeatureIn321AlignmentByName(sText, Me.FeaturesIn321Alignment)
                    If aFeature Is Nothing Then
                        aFeature = New o321AlignmentFeature(sID:=sText, FieldType:=CType(6, PCDLRN.ENUM_FIELD_TYPES), Index:=1, _WKSAlignment:=Me)
                        Me.FeaturesIn321Alignment.Add(aFeature)
                    End If
                    aFeature.IsOriginFeature = o321AlignmentFeature.IS_ORGIN_FEATURE.ORIGIN_FEAT
                End If


            Catch ex As Exception
                ' On any failure the object stays partly built: ID is set, and the list holds
                ' whatever slots were read before the error.
                MessageBox.Show(ex.Message, strFunctionName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub

#End Region

#Region "Properties"

        Public Property AlignmentLabel() As Common.PCDWrapper.SharedClasses.ClsAlignmentLabel
            Get
                Return Me._AlignmentLabel
            End Get
            Set(ByVal value As Common.PCDWrapper.SharedClasses.ClsAlignmentLabel)
                Me._AlignmentLabel = value
            End Set
        End Property

        Public Property ID() As String
            Get
                Return Me._ID
            End Get
            Set(ByVal value As String)
                Me._ID = value
            End Set
        End Property

        ''' <summary>
        ''' Reads level slot 1 live from the command, not from the list, so it reflects text written
        ''' later by UpdateTheRPSAlignmentCommand. It uses IsNullOrWhiteSpace whereas the
        ''' constructor uses IsNullOrEmpty, so a slot holding only spaces produces an entry but this
        ''' property returns False.
        ''' </summary>
        Public ReadOnly Property IsPointUsedInIteratAlgn() As Boolean
            Get
                Dim bOK As Boolean = False
                If Not Me._Cmd321Align Is Nothing Then
                    Dim sField01 As String = Me.Cmd321Align.GetText(CType(4, PCDLRN.ENUM_FIELD_TYPES), 1)
                    If Not String.IsNullOrWhiteSpace(sField01) Then
                        bOK = True
                    End If
                End If
                Return bOK
            End Get
        End Property

        ''' <summary>
        ''' Replacing the list does not update the WKSAlignment back reference held by the new
        ''' entries.
        ''' </summary>
        Public Property FeaturesIn321Alignment() As List(Of o321AlignmentFeature)
            Get
                Return Me._FeaturesIn321Alignment
            End Get
            Set(ByVal value As List(Of o321AlignmentFeature))
                Me._FeaturesIn321Alignment = value
            End Set
        End Property

        Public Property Cmd321Align() As PCDLRN.Command
            Get
                Return Me._Cmd321Align
            End Get
            Set(ByVal value As PCDLRN.Command)
                Me._Cmd321Align = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Builds the name to write, finds the entry whose ID equals sPOFeatureToReplace and sets
        ''' both text and expression of each slot its role flags record. Returns True when nothing
        ''' throws, including when no entry matches and nothing is written. The entry keeps its old
        ''' ID, so a second call must again pass the old name.
        ''' </summary>
        Public Function UpdateTheRPSAlignmentCommand(ByVal sPOFeatureToReplace As String, _
                                                     ByVal LocCSVFeature As ClsCSVFeature) As Boolean
            Dim bOK As Boolean = False
            Try
                ' Non-ESF features are written under their plain CSV name.
                Dim FeaturenameInWKSAlignment As String = LocCSVFeature.CSVFeatureName
                '' geändert, weil es Line und Plane Feat im 321AL ist => mit + zb ITEM(Plane1) , ITEM(Line1)
                If LocCSVFeature.IsWrittenAs.IsESF Then
                    ' Example: feature "PLN1" written as ESF becomes "PLN1.ITEM[PLN1]"; if it is
                    ' measured inside a contour point and OPR returns "PNT5" it becomes
                    ' "PLN1.ITEM[PNT5]"; if OPR returns Nothing the plain "PLN1" is kept.
                    If LocCSVFeature.IsMeasuredAsFeatureInsideAContourPoint Then
                        Dim tempFeat As ClsCSVFeature
                        tempFeat = LocCSVFeature.OPR.GetCSVFeatureForAlignment
                        If tempFeat IsNot Nothing Then
                            FeaturenameInWKSAlignment = String.Format("{0}.ITEM[{1}]", FeaturenameInWKSAlignment, tempFeat.CSVFeatureName)
                        End If
                    Else
                        FeaturenameInWKSAlignment = String.Format("{0}.ITEM[{1}]", FeaturenameInWKSAlignment, FeaturenameInWKSAlignment)
                    End If
                End If

                Dim aFeature As o321AlignmentFeature
                aFeature = Me.FindFeatureIn321AlignmentByName(sPOFeatureToReplace, Me.FeaturesIn321Alignment)

                If Not aFeature Is Nothing Then
                    Dim aGrid = Me.Cmd321Align.AlignmentCommand
                    ' The three Select blocks are independent, so an entry with a level and a
                    ' rotate role gets both slots rewritten. A role left at NONE writes nothing.
                    ' Since only the last level flag survives, a name that filled level slots 1
                    ' and 2 gets only slot 2 rewritten.
                    Select Case aFeature.IsLevelFeature
                        Case o321AlignmentFeature.IS_LEVEL_FEATURE.LEVEL_FEAT1
                            Me.Cmd321Align.PutText(FeaturenameInWKSAlignment, CType(4, PCDLRN.ENUM_FIELD_TYPES), 1)
                            Me.Cmd321Align.SetExpression(FeaturenameInWKSAlignment, CType(4, PCDLRN.ENUM_FIELD_TYPES), 1)
                        Case o321AlignmentFeature.IS_LEVEL_FEATURE.LEVEL_FEAT2
                            Me.Cmd321Align.PutText(FeaturenameInWKSAlignment, CType(4, PCDLRN.ENUM_FIELD_TYPES), 2)
                            Me.Cmd321Align.SetExpression(FeaturenameInWKSAlignment, CType(4, PCDLRN.ENUM_FIELD_TYPES), 2)
                        Case o321AlignmentFeature.IS_LEVEL_FEATURE.LEVEL_FEAT3
                            Me.Cmd321Align.PutText(FeaturenameInWKSAlignment, CType(4, PCDLRN.ENUM_FIELD_TYPES), 3)
                            Me.Cmd321Align.SetExpression(FeaturenameInWKSAlignment, CType(4, PCDLRN.ENUM_FIELD_TYPES), 3)
                    End Select

                    Select Case aFeature.IsRotateFeature
                        Case o321AlignmentFeature.IS_ROTATE_FEATURE.ROTATE_FEAT1
                            Me.Cmd321Align.PutText(FeaturenameInWKSAlignment, CType(5, PCDLRN.ENUM_FIELD_TYPES), 1)
                            Me.Cmd321Align.SetExpression(FeaturenameInWKSAlignment, CType(5, PCDLRN.ENUM_FIELD_TYPES), 1)
                        Case o321AlignmentFeature.IS_ROTATE_FEATURE.ROTATE_FEAT2
                            Me.Cmd321Align.PutText(FeaturenameInWKSAlignment, CType(5, PCDLRN.ENUM_FIELD_TYPES), 2)
                            Me.Cmd321Align.SetExpression(FeaturenameInWKSAlignment, CType(5, PCDLRN.ENUM_FIELD_TYPES), 2)
                    End Select

                    Select Case aFeature.IsOriginFeature
                        Case o321AlignmentFeature.IS_ORGIN_FEATURE.ORIGIN_FEAT
                            Me.Cmd321Align.PutText(FeaturenameInWKSAlignment, CType(6, PCDLRN.ENUM_FIELD_TYPES), 1)
                            Me.Cmd321Align.SetExpression(FeaturenameInWKSAlignment, CType(6, PCDLRN.ENUM_FIELD_TYPES), 1)
                    End Select
                End If

                bOK = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "UpdateTheRPSAlignmentCommand", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Finally
            End Try
            Return bOK
        End Function

        ''' <summary>
        ''' Linear search, returning the first entry whose ID equals ID under the ordinal,
        ''' case-sensitive String.Equals, or Nothing if none does. "pln1" does not match "PLN1", and
        ''' an ID of Nothing matches an entry whose ID is Nothing. A Nothing list throws inside the
        ''' Try, shows a message box and returns Nothing.
        ''' </summary>
        Public Function FindFeatureIn321AlignmentByName(ByVal ID As String, ByVal ListOf321AlignmentFeature As List(Of o321AlignmentFeature)) As o321AlignmentFeature
            Dim aFound As o321AlignmentFeature = Nothing
            Try
                For Each tmpFeature As o321AlignmentFeature In ListOf321AlignmentFeature
                    If String.Equals(tmpFeature.ID, ID) Then
                        aFound = tmpFeature
                        Exit For
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, "FindFeatureIn321AlignmentByName", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return aFound
        End Function

        ''' <summary>
        ''' Looks up each entry's ID in CSVFeatures and returns True once the loop ends; False only
        ''' if a lookup or the iteration throws.
        ''' </summary>
        Public Function Assign_AlignmentToCSVFeatures(ByRef CSVFeatures As ClsCSVFeatures) As Boolean
            Dim strFunctionName As String = "Cls321Alignment.Assign_AlignmentToCSVFeatures()"
            Dim bOK As Boolean = False
            Try

                ' Iterate throught all features build of iterative Alignment
                For Each tmpFeature As o321AlignmentFeature In Me.FeaturesIn321Alignment
                    ' Find the CSVFeature copy for the feature 
                    Dim aCSVFeature As ClsCSVFeature
                    aCSVFeature = CSVFeatures.FindCSVFeatureByName(tmpFeature.ID)
                Next
                bOK = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, strFunctionName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return bOK
        End Function

#Region "Overrides"

        ''' <summary>
        ''' Shows the alignment command's ID, for example in list controls.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.ID
        End Function

#End Region

    End Class

    ''' <summary>
    ''' One feature name used by a Cls321Alignment, with the slot it was first found in and the
    ''' roles it fills there.
    ''' </summary>
    <Serializable()>
    Public Class o321AlignmentFeature

        ''' <summary>
        ''' Values 1 to 3 match the level slot indices of field type 4 as the constructor of
        ''' Cls321Alignment assigns them; ROTATE_FEAT1 and 2 match rotate indices of field type 5.
        ''' </summary>
        Public Enum IS_LEVEL_FEATURE
            NONE = 0
            LEVEL_FEAT1 = 1
            LEVEL_FEAT2 = 2
            LEVEL_FEAT3 = 3
        End Enum
        Public Enum IS_ORGIN_FEATURE
            NONE = 0
            ORIGIN_FEAT = 1
        End Enum
        Public Enum IS_ROTATE_FEATURE
            NONE = 0
            ROTATE_FEAT1 = 1
            ROTATE_FEAT2 = 2
        End Enum


        ''' <summary>
        ''' Starts empty.
        ''' </summary>
        Protected _AdjustAxisList As List(Of String) = New List(Of String)

        ' From the measurement pattern we got this:
        Private _IsLevelFeature As IS_LEVEL_FEATURE = New IS_LEVEL_FEATURE
        Private _IsRotateFeature As IS_ROTATE_FEATURE = New IS_ROTATE_FEATURE
        Private _IsOriginFeature As IS_ORGIN_FEATURE = New IS_ORGIN_FEATURE

        Private _IsDimensionInRPSAlignment As Boolean = False
        Private _IsCommentInRPSAlignment As Boolean = False


        ''' <summary>
        ''' An entry built this way has ID and WKSAlignment Nothing, Index 0 and every role NONE.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Records only where the name was first found; role flags are set by the caller
        ''' afterwards. WKSAlignment is the owning alignment, giving each entry a back reference.
        ''' </summary>
        Public Sub New(ByVal sID As String, ByVal FieldType As PCDLRN.ENUM_FIELD_TYPES, ByVal Index As Integer, ByRef _WKSAlignment As Cls321Alignment)
            Me.ID = sID
            Me.Index = Index
            Me.FieldType = FieldType
            Me.WKSAlignment = _WKSAlignment

        End Sub

#Region "Properties"

        Public Property AdjustAxisList() As List(Of String)
            Get
                Return Me._AdjustAxisList
            End Get
            Set(ByVal value As List(Of String))
                Me._AdjustAxisList = value
            End Set
        End Property

        Public Property IsLevelFeature() As IS_LEVEL_FEATURE
            Get
                Return Me._IsLevelFeature
            End Get
            Set(ByVal value As IS_LEVEL_FEATURE)
                Me._IsLevelFeature = value
            End Set
        End Property

        Public Property IsRotateFeature() As IS_ROTATE_FEATURE
            Get
                Return Me._IsRotateFeature
            End Get
            Set(ByVal value As IS_ROTATE_FEATURE)
                Me._IsRotateFeature = value
            End Set
        End Property

        Public Property IsOriginFeature() As IS_ORGIN_FEATURE
            Get
                Return Me._IsOriginFeature
            End Get
            Set(ByVal value As IS_ORGIN_FEATURE)
                Me._IsOriginFeature = value
            End Set
        End Property


        Public Property IsDimensionInRPSAlignment() As Boolean
            Get
                Return Me._IsDimensionInRPSAlignment
            End Get
            Set(ByVal value As Boolean)
                Me._IsDimensionInRPSAlignment = value
            End Set
        End Property

        Public Property IsCommentInRPSAlignment() As Boolean
            Get
                Return Me._IsCommentInRPSAlignment
            End Get
            Set(ByVal value As Boolean)
                Me._IsCommentInRPSAlignment = value
            End Set
        End Property


        Public Property ID() As String
        Public Property Index() As Integer
        Public Property FieldType() As PCDLRN.ENUM_FIELD_TYPES
        Public Property WKSAlignment() As Cls321Alignment

#End Region

#Region "Overrides"

        ''' <summary>
        ''' Example: ID "PLN1" in alignment "A1" gives "PLN1, A1"; if either is missing, Object's
        ''' ToString returns the full type name.
        ''' </summary>
        Public Overrides Function ToString() As String
            If Me.ID IsNot Nothing AndAlso Me.WKSAlignment IsNot Nothing Then
                Return String.Format("{0}, {1}", Me.ID, Me.WKSAlignment.ID)
            Else
                Return MyBase.ToString
            End If
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Matches o321AlignmentFeature entries by ID for use as a List predicate through AddressOf
    ''' CompareNames.
    ''' </summary>
    Public Class Predicate_FeaturesIn321Alignment
        Private _key As Guid
        Private _name As String
        ''' <summary>
        ''' With this constructor _name stays Nothing, so CompareNames is True only for entries
        ''' whose ID is Nothing.
        ''' </summary>
        Sub New(ByVal key As Guid)
            _key = key
        End Sub

        Sub New(ByVal name As String)
            _name = name
        End Sub

        ''' <summary>
        ''' Uses the same ordinal, case-sensitive comparison as FindFeatureIn321AlignmentByName; a
        ''' Nothing obj throws.
        ''' </summary>
        Public Function CompareNames(ByVal obj As o321AlignmentFeature) As Boolean
            Return String.Equals(_name, obj.ID)
        End Function
    End Class

    ''' <summary>
    ''' Gives a property editor a drop-down of two fixed strings; because GetStandardValuesExclusive
    ''' returns False, any other typed text is still accepted.
    ''' </summary>
    Public Class ArtDerElementErkennung_Converter
        Inherits StringConverter

        Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            Return New TypeConverter.StandardValuesCollection(New String() {"VW", "VALVIVIA"})
        End Function

        Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Groups two CSV features with a third, two status flags and a list index; it has no logic of
    ''' its own, so whoever fills it keeps the flags consistent.
    ''' </summary>
    <Serializable()>
    Public Class oCSVSymmetriePunkt
        Public Property IsComplete() As Boolean
        Public Property WasWrittenAlready() As Boolean
        Public Property APunktFürSymmetrie() As ClsCSVFeature
        Public Property BPunktFürSymmetrie() As ClsCSVFeature
        Public Property SymmetriePunkt() As ClsCSVFeature

        Public Property IndexInAllCSVFeaturesList() As Integer

    End Class

    ''' <summary>
    ''' Records a CSV input line that was not handled: its line number, command name and raw text.
    ''' </summary>
    <Serializable()>
    Public Class oNotSupportedCommand
        Protected _ILineNumberInCSVFile As Integer
        Protected _CSVCommandName As String
        Protected _CSVInputLine As String

        Public Sub New()

        End Sub


        ''' <summary>
        ''' The ByRef parameters are only read; the fields receive copies of the integer and of the
        ''' string references.
        ''' </summary>
        Public Sub New(ByRef iLineNumberInCSVFile As Integer, ByRef sCSVCommandName As String, ByRef sCSVInputLine As String)
            Me._ILineNumberInCSVFile = iLineNumberInCSVFile
            Me._CSVCommandName = sCSVCommandName
            Me._CSVInputLine = sCSVInputLine
        End Sub

        Public Property ILineNumberInCSVFile() As Integer
            Get
                Return Me._ILineNumberInCSVFile
            End Get
            Set(ByVal value As Integer)
                Me._ILineNumberInCSVFile = value
            End Set
        End Property

        Public Property CSVCommandName() As String
            Get
                Return Me._CSVCommandName
            End Get
            Set(ByVal value As String)
                Me._CSVCommandName = value
            End Set
        End Property

        Public Property CSVInputLine() As String
            Get
                Return Me._CSVInputLine
            End Get
            Set(ByVal value As String)
                Me._CSVInputLine = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Describes one part program, built either from an attach command, from a part program object,
    ''' or from plain strings; FI is set only when a file name is known.
    ''' </summary>
    <Serializable()>
    Public Class AttachPP
        Private Const ConstClassName As String = "AttachPP"

        Private _WAttachCommand As Common.PCDWrapper.ClsCommandWrapper
        Public ReadOnly Property WAttachCommand() As Common.PCDWrapper.ClsCommandWrapper
            Get
                Return Me._WAttachCommand
            End Get
        End Property

        Private _WPp As Common.PCDWrapper.ClsPPWrapper
        Public ReadOnly Property WPp() As Common.PCDWrapper.ClsPPWrapper
            Get
                Return Me._WPp
            End Get
        End Property

        Private _FI As IO.FileInfo
        Public ReadOnly Property FI() As IO.FileInfo
            Get
                Return Me._FI
            End Get
        End Property

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Name is stored as given here and is not derived from the file name; the auto-property
        ''' backing fields _ID, _FileName and _Name are written directly.
        ''' </summary>
        Public Sub New(ID As String, FileName As String, Name As String)
            Me._ID = ID
            Me._FileName = FileName
            Me._Name = Name
            ' FileInfo does not require the file to exist; an empty or Nothing name leaves FI
            ' Nothing.
            If Not String.IsNullOrEmpty(FileName) Then
                Me._FI = New IO.FileInfo(FileName)
            End If
        End Sub

        ''' <summary>
        ''' The owning part program is reached through two Parent steps, from the command to its
        ''' commands collection and from there to the part program; a parent of another type makes
        ''' DirectCast throw, which is caught so that ID, FileName and Name stay Nothing.
        ''' </summary>
        Public Sub New(ByVal _WAttachCommand As Common.PCDWrapper.ClsCommandWrapper)
            Dim strFunctionName As String = String.Format("{0} - Sub New()", ConstClassName)
            Try
                Me._WAttachCommand = _WAttachCommand
                Me._WPp = New Common.PCDWrapper.ClsPPWrapper(DirectCast(DirectCast(Me.WAttachCommand.Parent, PCDLRN.ICommands).Parent, PCDLRN.IPartProgram))

                Me.ID = Me.WAttachCommand.ID
                ' The attached file name is read from field type 152, index 0.
                Me.FileName = Me.WAttachCommand.GetText(CType(152, PCDLRN.ENUM_FIELD_TYPES), 0)
                If Not String.IsNullOrEmpty(Me.FileName) Then
                    Me._FI = New IO.FileInfo(Me.FileName)
                    ' Name keeps only the file part of the path, for example "D:\Progs\Part.PRG"
                    ' gives "Part.PRG".
                    Me.Name = Me.FI.Name
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, strFunctionName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' ID is never set by this constructor and stays Nothing.
        ''' </summary>
        Public Sub New(ByVal _PartProgran As PCDLRN.PartProgram)
            Dim strFunctionName As String = String.Format("{0} - Sub New()", ConstClassName)
            Try
                Me._WPp = New Common.PCDWrapper.ClsPPWrapper(_PartProgran)

                ' A path FileInfo rejects throws and is caught after _WPp and FileName are already
                ' set, leaving FI and Name Nothing.
                Me.FileName = Me.WPp.FullName
                If Not String.IsNullOrEmpty(Me.FileName) Then
                    Me._FI = New IO.FileInfo(Me.FileName)
                    Me.Name = Me.FI.Name
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, strFunctionName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        Public Property ID() As String
        Public Property FileName() As String
        Public Property Name() As String
    End Class

    ''' <summary>
    ''' Holds an ID, a CSV feature and a list of axis names that starts empty; neither constructor
    ''' sets CSVFeature.
    ''' </summary>
    <Serializable()>
    Public Class DimensionAxisInfo
        Public Property ID() As String
        Public Property CSVFeature() As ICSVFeature
        Public Property AxisList() As List(Of String) = New List(Of String)

        Public Sub New()

        End Sub

        Public Sub New(ID As String)
            Me.ID = ID
        End Sub


    End Class

End Namespace
