' Models one contour-point toolkit command as up to seven sub-points in the slots PPP1, PPP2 and
' DP1 to DP5, and moves that group between a PCDLRN toolkit command, CSV_OPR objects and CSV text.
' Read_VWContourPoint_FromCommand pulls the toolkit data into the fields and derives two runout
' points from the slice plane and the sub-points' vectors. Write_VWContourPoint adds a new command
' and hands it to Update_VWContourPoint, which pushes each sub-point, its strategy distance and
' the relative-measure reference back into it. Convert_ToCSV_OPR and Write_ToCSVFile first fix
' roles and order through CreateList_FeatureInExecutionOrder or fixed per-type sequences, then
' emit CSV features or rows. A shared _PropertiesStringList gathers "name = value" lines from
' several setters and is cleared only by one constructor, so GetStringListOfProperties relies on
' constructing before reading.
Option Strict On
Imports Common.PCDWrapper
Imports Common.CommonEnumerations
Imports Common.ProcessThePPCommands.SharedRegex
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace ProcessINSFile
    ''' <summary>
    ''' The seven role slots are the core state: PPP1 and PPP2 receive the pre-probing roles, DP1 to
    ''' DP5 the measured roles. Which slot holds which role depends on the type string and is fixed
    ''' twice, once by the VWFeatureList constructor and again by
    ''' CreateList_FeatureInExecutionOrder. Every reader and writer below treats a Nothing slot as
    ''' absent, either leaving it out or writing its Skip flag, so slot order and the type string
    ''' must stay in step across all of them.
    ''' </summary>
    <Serializable()> Public Class VWContourPoint
        Inherits ClsVWFeatureBase
        Implements IVWFeature
        ''' <summary>
        ''' Working object filled by Convert_ToCSV_OPR; because it is a field, each call replaces
        ''' the previous result, and after a failed call it holds whatever was built before the
        ''' exception.
        ''' </summary>
        Private i_OPR As CSV_OPR
        ''' <summary>
        ''' Passed to AddByCreationGuid by Write_VWContourPoint, so every command this class creates
        ''' is made with this value; the two constants below sit beside it as public values for
        ''' other code.
        ''' </summary>
        Public Const sCreationGUID As String = "e4c57f1d-2b9f-4660-a077-d02d34ad9026"
        Public Const sCreationGUID_PP As String = "edcb9712-8c8f-493a-9b03-81992d670934"
        Public Const sCreationGUID_EEP As String = "81ded070-f18e-4f2c-bdca-6102cff35665"
        ''' <summary>
        ''' Placed between the command ID and the elapsed time in the Trace lines written by
        ''' Write_VWContourPoint and Update_VWContourPoint.
        ''' </summary>
        Private Const sSeperator As String = ": "
        ''' <summary>
        ''' F3 keeps three decimals, so a plane coordinate of 12.34567 becomes "12.346" in the
        ''' section plane that Convert_ToCSV_OPR builds.
        ''' </summary>
        Private Const sCoordFormat As String = "F3"
        Private Const sVectFormat As String = "F6"

        'Common Properties for a VWFeature
        'Whereby every property is an TKCommand Property further down below...
        Private _WrappedCmd As ClsCommandWrapper
        ''' <summary>
        ''' Filled only at the end of a successful Read_VWContourPoint_FromCommand with the
        ''' non-empty slots in the order PPP1, PPP2, DP1 to DP5; until such a read has finished it
        ''' is Nothing.
        ''' </summary>
        Private _InternalPoints As ObservableCollection(Of ClsVWFeature)
        ''' <summary>
        ''' Default collection view of _InternalPoints for binding; WPF keeps one default view per
        ''' source collection, so every binding to it shares the current item, sorting and
        ''' filtering.
        ''' </summary>
        Private _InternalPointsView As ListCollectionView
        Protected _PCDCmd As PCDLRN.Command
        Protected _ID As String
        Protected _IndexInPP As Integer
        ''' <summary>
        ''' Measuring order consumed by Convert_ToCSV_OPR; CreateList_FeatureInExecutionOrder clears
        ''' and refills it, so its content always follows the type string last passed there.
        ''' </summary>
        Protected _ExecutionOrder As New List(Of ClsVWFeature)

        Protected _CreationGUID As String
        Protected _UID As New ClsUID
        Protected _OPR As CSV_OPR
        ''' <summary>
        ''' Relative-measure reference: read from the toolkit keys, or from an OPR's
        ''' TELRILIN_MEASURE_REF parameter, written back by Update_VWContourPoint and exported
        ''' through its IDExport value by Convert_ToCSV_OPR.
        ''' </summary>
        Protected _RMeas As New oRMEAS
        Protected _Distance As String 'Used for Automove
        Protected _Layer As String
        ''' <summary>
        ''' Each role slot may stay Nothing when the feature list or the command lacks that point;
        ''' readers and writers check every slot, but a few paths use DP1, DP2 or DP5 without a
        ''' check and rely on them being present.
        ''' </summary>
        Protected _PPP1 As ClsVWFeature
        Protected _PPP2 As ClsVWFeature
        Protected _DP1 As ClsVWFeature
        Protected _DP2 As ClsVWFeature
        Protected _DP3 As ClsVWFeature
        Protected _DP4 As ClsVWFeature
        Protected _DP5 As ClsVWFeature
        Protected _SafeMovePnt As New oXYZ
        ''' <summary>
        ''' NonSerialized fields are skipped by binary serialization, and field initializers do not
        ''' run when such an object is deserialized, so the slice plane, runout points and validity
        ''' flags come back as Nothing or False until a full read fills them again.
        ''' </summary>
        <NonSerialized> Protected _SliceCADPlane As New Math.SOLLETIX.Plane
        <NonSerialized> Protected _R1RunoutPoint As oRunoutPoint
        <NonSerialized> Protected _R2RunoutPoint As oRunoutPoint
        <NonSerialized> Protected _R1Valid As Boolean
        <NonSerialized> Protected _R2Valid As Boolean
        ''' <summary>
        ''' Its property setter pushes the same ID to every slot that exists at that moment, so
        ''' assigning it after the slots are filled keeps all sub-points on one plane.
        ''' </summary>
        Protected _SliceCADPlaneID As String = String.Empty
        Protected _SliceCADPlaneCSVFeature As ClsCSVFeature
        Protected _IsSymmetrical As Boolean
        Protected _RP1SnapSurfaceVector As Boolean = Nothing
        Protected _RP1SnapEdgeVector As Boolean = Nothing

        ''' <summary>
        ''' New objects start as newly created features; Update_VWContourPoint writes the safe
        ''' distance and AvoidanceMove data only while WriteCase still holds this value.
        ''' </summary>
        Protected _WriteCase As ClsVWFeature.ENUM_WRITECASE = ClsVWFeature.ENUM_WRITECASE.NEW_CREATED_FEATURE

        'Return the property of the processed Commands, e.g. the content of the various properties in !General!
        Private Shared _PropertiesStringList As New List(Of String)

        ''' <summary>
        ''' Splits a toolkit reference such as "K1.ITEM[P12]" into "K1.ITEM", "P12" and an empty
        ''' piece; Convert_ToCSV_OPR keeps the middle piece when exactly three pieces result.
        ''' </summary>
        Private Shared ReadOnly BracketSeparators As Char() = {"["c, "]"c}

        ''' <summary>
        ''' Leaves every slot empty and sets no type; a later Read_VWContourPoint_FromCommand or
        ''' direct property assignments fill the object.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        'Used for all basic segments except following
        Public Sub New(sTKFeatureType As String, Optional OPR As CSV_OPR = Nothing)
            ' _PropertiesStringList is Shared, so this Clear empties it for every instance at
            ' once; only this constructor clears it, while the ID, CreationGUID, Distance, Layer
            ' and snap setters and the safe-move reader append lines to it.
            _PropertiesStringList.Clear()
            MP = sTKFeatureType
            Try

                ' With an OPR, Read_RMEASFromOPR also stores it in the OPR property and may set
                ' RMeas from its TELRILIN_MEASURE_REF parameter; without one the OPR property
                ' stays Nothing.
                If OPR IsNot Nothing Then 'Used for !Measure
                    Read_RMEASFromOPR(OPR)
                End If
            Catch ex As Exception
                ' Any exception is only shown in a warning box; the constructor still completes
                ' and the object keeps whatever state it reached.
                MessageBox.Show(ex.Message, "VWContourPoint - Sub New(sTKFeatureType, OPR)", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Builds a contour point from an already parsed feature list: each slot is looked up by
        ''' role in VWFeatureList, and the type string decides which role lands in which slot. The
        ''' lookup result is stored as it comes back, so a role absent from the list leaves its slot
        ''' Nothing, which later writers turn into a Skip flag or leave out.
        ''' </summary>
        Public Sub New(VWFeatureList As VWFeatures, sTKFeatureType As String, OPR As CSV_OPR)
            Try
                MP = sTKFeatureType
                Me.OPR = OPR
                'Create internal point properties
                Read_RMEASFromOPR(OPR)

                ' The mappings differ per type; VWBF, for example, puts the TELRILIN_TNG_PT role
                ' in DP1 and TELRILIN_FORM_PT1 in DP2, which CreateList_FeatureInExecutionOrder
                ' and Write_ToCSVFile expect when they treat DP2 as the carrier for that type.
                Select Case sTKFeatureType
                    Case "VWBA"
                        _PPP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT1)
                        _PPP2 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT2)
                        _DP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1)
                        _DP2 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT2)

                    Case "VWBD"
                        ' VWBD is accepted only for one value of the CSV settings' Firma; any
                        ' other value throws here, the warning box appears, and no slot is filled
                        ' although OPR and RMeas are already set.
                        Select Case OPR.CSVFeature.Parent.CSVSettings.Firma
                            Case ENUM_COMPANIES.IXVIVAN_IPE
                                _PPP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT1)
                                _PPP2 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT2)
                                _DP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1)
                                _DP2 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT2)
                                _DP3 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_CORNER_PT)

                            Case Else
                                Throw New Exception(vbCrLf & "Not yet supported : " & sTKFeatureType)

                        End Select

                    Case "VWBF"
                        _PPP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_TNG_PT)
                        _PPP2 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_FORM_PT1)
                        _DP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_TNG_PT)
                        _DP2 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1)

                    Case "VWBH"
                        _PPP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT1)
                        _PPP2 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_MID_PT)
                        _DP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1)
                        _DP2 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_MID_PT)
                        _DP3 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_TNG_PT)
                        _DP4 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_MID_TNG_PT)

                    Case "VWBK"
                        _PPP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT1)
                        _PPP2 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_CUT_PT) 'Anfahrpunkt - Cutting Point is stored in DP2
                        _DP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1)
                        _DP2 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_CUT_PT) 'Schnittpunkt

                    Case "VWBM"
                        _PPP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT1)
                        _PPP2 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT2)
                        _DP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1)
                        _DP2 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT2)
                        _DP3 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_TNG_PT)

                    Case "VWBN"
                        _PPP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT1)
                        _PPP2 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT2)
                        _DP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1)
                        _DP2 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT2)
                        _DP3 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_TNG_PT)
                        _DP4 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_CORNER_TNG_PT)
                        _DP5 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_CORNER_PLN)

                    Case "VWBP"
                        _PPP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT1)
                        ' The two-argument If returns its first operand unless that is Nothing, so
                        ' PPP2 gets the MID_PT pre-probing point when the list has it and falls
                        ' back to the PT2 role otherwise; DP2 and DP5 below follow the same
                        ' first-found rule.
                        _PPP2 = If(VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_MID_PT),
                                VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT2)) 'For TELRILIN_BP it is called TELRILIN_PRE_PROBING_PT2 - if I use PP to measure all 6 elements in one go.
                        _DP1 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1)
                        _DP2 = If(VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_MID_PT),
                               VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT2)) 'For TELRILIN_BP it is called TELRILIN_FORM_PT2 - if I use PP to measure all 6 elements in one go.
                        _DP3 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_TNG_PT)
                        _DP4 = VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_MID_TNG_PT)
                        _DP5 = If(VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_EDGE_MID_PT),
                                VWFeatureList.FindByRole(ClsVWFeature.ENUM_ROLE.TELRILIN_CORNER_PT))

                    ' Unlisted types throw and surface only as the warning box; the OPR and RMeas
                    ' assignments above have already happened by then.
                    Case Else
                        Throw New Exception(vbCrLf & "Not yet supported : " & sTKFeatureType)
                End Select

            Catch ex As Exception
                MessageBox.Show(ex.Message, "VWContourPoint - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
        Public Property WrappedCmd As ClsCommandWrapper
            Get
                Return _WrappedCmd
            End Get
            Set(value As ClsCommandWrapper)
                _WrappedCmd = value
            End Set
        End Property
        Private Property InternalPoints As ObservableCollection(Of ClsVWFeature)
            Get
                Return _InternalPoints
            End Get
            Set(value As ObservableCollection(Of ClsVWFeature))
                _InternalPoints = value
            End Set
        End Property
        Public Property InternalPointsView As ListCollectionView
            Get
                Return _InternalPointsView
            End Get
            Set(value As ListCollectionView)
                _InternalPointsView = value
            End Set
        End Property
        Public Property PCDCmd As PCDLRN.Command
            Get
                Return _PCDCmd
            End Get
            Set(value As PCDLRN.Command)
                _PCDCmd = value
            End Set
        End Property
        <Xml.Serialization.XmlAttribute()>
        Public Property ID As String Implements IVWFeature.ID
            Get
                Return _ID
            End Get
            Set(value As String)
                _ID = value
                ' Each assignment also appends "ID = value" to the shared list, so reading a
                ' command adds a line here that GetStringListOfProperties later returns.
                _PropertiesStringList.Add("ID = " & value)
            End Set
        End Property
        Public Property IndexInPP As Integer Implements IVWFeature.IndexInPP
            Get
                Return _IndexInPP
            End Get
            Set(value As Integer)
                _IndexInPP = value
            End Set
        End Property
        <Xml.Serialization.XmlArray()>
        Public Property ExecutionOrder As List(Of ClsVWFeature)
            Get
                Return _ExecutionOrder
            End Get
            Set(value As List(Of ClsVWFeature))
                _ExecutionOrder = value
            End Set
        End Property
        <Xml.Serialization.XmlElement(ElementName:="MyCreationGUID")>
        Public Property CreationGUID As String
            Get
                Return _CreationGUID
            End Get
            Set(value As String)
                _CreationGUID = value
                _PropertiesStringList.Add("CreationGUID = " & value)
            End Set
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public Property UID As ClsUID
            Get
                Return _UID
            End Get
            Set(value As ClsUID)
                _UID = value
            End Set
        End Property
        ''' <summary>
        ''' Set by the VWFeatureList constructor and by Read_RMEASFromOPR; Update_VWContourPoint
        ''' reads the strategy distances through this property while taking the strategy name from
        ''' its own OPR argument, so both must point at a feature with an MST for distances to be
        ''' written.
        ''' </summary>
        Public Property OPR As CSV_OPR
            Get
                Return _OPR
            End Get
            Set(value As CSV_OPR)
                _OPR = value
            End Set
        End Property
        Public Property RMeas As oRMEAS Implements IVWFeature.RMeas
            Get
                Return _RMeas
            End Get
            Set(value As oRMEAS)
                _RMeas = value
                Dim i = Me.DP1
            End Set
        End Property

        Public Property Distance As String
            Get
                Return _Distance
            End Get
            Set(value As String)
                _Distance = value
                _PropertiesStringList.Add("Distance = " & value)
            End Set
        End Property
        Public Property Layer As String Implements IVWFeature.Layer
            Get
                Return _Layer
            End Get
            Set(value As String)
                _Layer = value
                _PropertiesStringList.Add("Layer = " & value)
            End Set
        End Property
        ''' <summary>
        ''' This is the left or upper point
        ''' </summary>
        Public Property PPP1 As ClsVWFeature
            Get
                Return _PPP1
            End Get
            Set(value As ClsVWFeature)
                _PPP1 = value
            End Set
        End Property
        Public Property PPP2 As ClsVWFeature
            Get
                Return _PPP2
            End Get
            Set(value As ClsVWFeature)
                _PPP2 = value
            End Set
        End Property
        Public Property DP1 As ClsVWFeature
            Get
                Return _DP1
            End Get
            Set(value As ClsVWFeature)
                _DP1 = value
            End Set
        End Property
        Public Property DP2 As ClsVWFeature
            Get
                Return _DP2
            End Get
            Set(value As ClsVWFeature)
                _DP2 = value
            End Set
        End Property
        Public Property DP3 As ClsVWFeature
            Get
                Return _DP3
            End Get
            Set(value As ClsVWFeature)
                _DP3 = value
            End Set
        End Property
        Public Property DP4 As ClsVWFeature
            Get
                Return _DP4
            End Get
            Set(value As ClsVWFeature)
                _DP4 = value
            End Set
        End Property
        Public Property DP5 As ClsVWFeature
            Get
                Return _DP5
            End Get
            Set(value As ClsVWFeature)
                _DP5 = value
            End Set
        End Property
        Public Property SafeMovePnt As oXYZ
            Get
                Return _SafeMovePnt
            End Get
            Set(value As oXYZ)
                _SafeMovePnt = value
            End Set
        End Property
        Public Property SliceCADPlane As Math.SOLLETIX.Plane
            Get
                Return _SliceCADPlane
            End Get
            Set(value As Math.SOLLETIX.Plane)
                _SliceCADPlane = value
            End Set
        End Property
        Public Property R1RunoutPoint As oRunoutPoint
            Get
                Return _R1RunoutPoint
            End Get
            Set(value As oRunoutPoint)
                _R1RunoutPoint = value
                'Can nicht just now be created as the TG-File is still lacking
            End Set
        End Property
        Public Property R2RunoutPoint As oRunoutPoint
            Get
                Return _R2RunoutPoint
            End Get
            Set(value As oRunoutPoint)
                _R2RunoutPoint = value
                'Can nicht just now be created as the TG-File is still lacking
            End Set
        End Property
        Public Property R1Valid As Boolean
            Get
                Return _R1Valid
            End Get
            Set(value As Boolean)
                _R1Valid = value
                'Can nicht just now be created as the TG-File is still lacking
            End Set
        End Property
        Public Property R2Valid As Boolean
            Get
                Return _R2Valid
            End Get
            Set(value As Boolean)
                _R2Valid = value
                'Can nicht just now be created as the TG-File is still lacking
            End Set
        End Property
        Public Property SliceCADPlaneID As String Implements IVWFeature.SliceCADPlaneID
            Get
                Return _SliceCADPlaneID
            End Get
            Set(value As String)
                _SliceCADPlaneID = value
                ' Only slots that exist right now receive the ID; a slot assigned later keeps its
                ' own value, so this property should be set after the slots are filled.
                If _PPP1 IsNot Nothing Then PPP1.SliceCADPlaneID = _SliceCADPlaneID
                If _PPP2 IsNot Nothing Then PPP2.SliceCADPlaneID = _SliceCADPlaneID
                If _DP1 IsNot Nothing Then DP1.SliceCADPlaneID = _SliceCADPlaneID
                If _DP2 IsNot Nothing Then DP2.SliceCADPlaneID = _SliceCADPlaneID
                If _DP3 IsNot Nothing Then DP3.SliceCADPlaneID = _SliceCADPlaneID
                If _DP4 IsNot Nothing Then DP4.SliceCADPlaneID = _SliceCADPlaneID
                If _DP5 IsNot Nothing Then DP5.SliceCADPlaneID = _SliceCADPlaneID
            End Set
        End Property
        Public Property SliceCADPlaneCSVFeature As ClsCSVFeature Implements IVWFeature.SliceCADPlaneCSVFeature
            Get
                Return _SliceCADPlaneCSVFeature
            End Get
            Set(value As ClsCSVFeature)
                _SliceCADPlaneCSVFeature = value
            End Set
        End Property
        Public Property IsSymmetrical As Boolean Implements IVWFeature.IsSymmetrical
            Get
                Return _IsSymmetrical
            End Get
            Set(value As Boolean)
                _IsSymmetrical = value
                ' Goes through the Layer property, so a "Layer = 33" or "Layer = 32" line is also
                ' appended to the shared list.
                If value = True Then Layer = "33" Else Layer = "32"
                ' Pre-probing slots get "1" or "0" while the DP slots copy this object's "33" or
                ' "32"; CStr of a Boolean gives "True" or "False" for Symmetrical. The compare
                ' branch of Read_VWContourPoint_FromCommand sets the same pairs, chosen by
                ' DesiredPoint instead of by slot.
                If _PPP1 IsNot Nothing Then PPP1.Symmetrical = CStr(value) : If value = True Then PPP1.Layer = "1" Else PPP1.Layer = "0"
                If _PPP2 IsNot Nothing Then PPP2.Symmetrical = CStr(value) : If value = True Then PPP2.Layer = "1" Else PPP2.Layer = "0"
                If _DP1 IsNot Nothing Then DP1.Symmetrical = CStr(value) : DP1.Layer = Layer
                If _DP2 IsNot Nothing Then DP2.Symmetrical = CStr(value) : DP2.Layer = Layer
                If _DP3 IsNot Nothing Then DP3.Symmetrical = CStr(value) : DP3.Layer = Layer
                If _DP4 IsNot Nothing Then DP4.Symmetrical = CStr(value) : DP4.Layer = Layer
                If _DP5 IsNot Nothing Then DP5.Symmetrical = CStr(value) : DP5.Layer = Layer

            End Set
        End Property

        Public Property RP1SnapSurfaceVector As Boolean
            Get
                Return _RP1SnapSurfaceVector
            End Get
            Set(value As Boolean)
                _RP1SnapSurfaceVector = value
                ' CStr of a Boolean yields "True" or "False", so the appended line reads, for
                ' example, "RP1SnapSurfaceVector = True".
                _PropertiesStringList.Add("RP1SnapSurfaceVector = " & CStr(value))
            End Set
        End Property
        Public Property RP1SnapEdgeVector As Boolean
            Get
                Return _RP1SnapEdgeVector
            End Get
            Set(value As Boolean)
                _RP1SnapEdgeVector = value
                _PropertiesStringList.Add("RP1SnapEdgeVector = " & CStr(value))
            End Set
        End Property
        Public Property WriteCase As ClsVWFeature.ENUM_WRITECASE Implements IVWFeature.WriteCase
            Get
                Return _WriteCase
            End Get
            Set(value As ClsVWFeature.ENUM_WRITECASE)
                _WriteCase = value
            End Set
        End Property
        ''' <summary>
        ''' Reads one toolkit command into this object and returns True only when every step ran
        ''' without an exception. With forCompareOnly set it skips the set ID, creation GUID, type,
        ''' distance, safe-move point, slice plane and runout data, and instead copies thickness
        ''' toggle, symmetry and layers onto each sub-point, so the result suits a comparison but
        ''' lacks what a write-back needs.
        ''' </summary>
        Public Function Read_VWContourPoint_FromCommand(cmd As PCDLRN.Command, Optional ByVal forCompareOnly As Boolean = False) As Boolean
            'cmd: VWFeature
            Dim bRet As Boolean = False
            Try
                ' The wrapper kept here is later handed to DP1 to DP5 as wCommandToFindAlignment
                ' by Update_VWContourPoint, so that part of an update depends on a prior read on
                ' the same object.
                WrappedCmd = New ClsCommandWrapper(cmd, Nothing)
                Dim listVWFeaturesBase As New List(Of ClsVWFeature)
                _PCDCmd = cmd

                'MST-Section
                ID = cmd.ID
                If Not forCompareOnly Then SetID = CStr(cmd.GetToolkitData("Set"))
                If Not forCompareOnly Then CreationGUID = CStr(cmd.GetToolkitData("CreationGUID"))
                ' The type comes from the VWMP key, the same key Write_VWContourPoint fills with
                ' the type plus the XML postfix; in compare mode the type keeps whatever value the
                ' object already had.
                If Not forCompareOnly Then MP = CStr(cmd.GetToolkitData("VWMP"))
                'RMEAS-Section
                RMeas.ID = CStr(cmd.GetToolkitData("RELATIVEMEASUREFEATURE"))
                RMeas.IDX = CStr(cmd.GetToolkitData("RELATIVEMEASUREFEATUREX"))
                RMeas.IDY = CStr(cmd.GetToolkitData("RELATIVEMEASUREFEATUREY"))
                RMeas.IDZ = CStr(cmd.GetToolkitData("RELATIVEMEASUREFEATUREZ"))
                ' RMEASTYPE goes through CInt before the enum cast; Update_VWContourPoint writes 1
                ' to that key whenever it writes a reference.
                RMeas.Type = CType(CInt(cmd.GetToolkitData("RMEASTYPE")), oRMEAS.RMEAS_TYPE)
                If Not forCompareOnly Then Distance = CStr(cmd.GetToolkitData("Distance"))
                'Common

                ActlThickness = CDbl(CStr(cmd.GetToolkitData("ActlThickness")))
                ' ActlThickness and ThicknessToggle are read in both modes; CDbl on an empty or
                ' non-numeric thickness entry throws, which ends the read in the error box with
                ' False returned and the later slots unread.
                ThicknessToggle = CInt(cmd.GetToolkitData("ThicknessToggle"))

                ' Full reads only: the safe-move point, then the slice plane with X, Y, Z from the
                ' SliceCAD_Coord keys and I, J, K from the SliceCAD_Vector keys; the runout
                ' computation further down takes its plane normal from this plane.
                If Not forCompareOnly Then
                    'SafeMovePoint
                    SafeMovePnt = VWContourPoint.ReadTheSafeMovePointForAContourFeature(cmd)
                    Me.SliceCADPlane.X = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("SliceCAD_Coord.X")))
                    Me.SliceCADPlane.Y = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("SliceCAD_Coord.Y")))
                    Me.SliceCADPlane.Z = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("SliceCAD_Coord.Z")))
                    Me.SliceCADPlane.I = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("SliceCAD_Vector.X")))
                    Me.SliceCADPlane.J = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("SliceCAD_Vector.Y")))
                    Me.SliceCADPlane.K = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("SliceCAD_Vector.Z")))
                End If

                'Commmon
                PPP1 = ClsVWFeature.Read_VWFeature("PPP1", cmd, Me, Nothing, forCompareOnly)
                ' All seven slots are read before the VWBK copy and the runout computation, which
                ' use DP1 and DP2 for every type and DP5 for VWBP; a slot missing from the command
                ' comes back however Read_VWFeature reports it.
                PPP2 = ClsVWFeature.Read_VWFeature("PPP2", cmd, Me, Nothing, forCompareOnly)
                DP1 = ClsVWFeature.Read_VWFeature("DP1", cmd, Me, Nothing, forCompareOnly)
                DP2 = ClsVWFeature.Read_VWFeature("DP2", cmd, Me, Nothing, forCompareOnly)
                DP3 = ClsVWFeature.Read_VWFeature("DP3", cmd, Me, Nothing, forCompareOnly)
                DP4 = ClsVWFeature.Read_VWFeature("DP4", cmd, Me, Nothing, forCompareOnly)
                DP5 = ClsVWFeature.Read_VWFeature("DP5", cmd, Me, Nothing, forCompareOnly)

                ' For VWBK, PPP2 takes DP2's THEO, TARG and ACTL, in line with the constructor
                ' where the cutting point sits in DP2; both slots must exist here or the read
                ' fails into the error box.
                If String.Equals(MP, "VWBK") Then 'VWBK
                    PPP2.THEO = DP2.THEO
                    PPP2.TARG = DP2.TARG
                    PPP2.ACTL = DP2.ACTL
                End If

                'Am 1.Nov. geändert VWBD
                If forCompareOnly Then
                    ' Compare mode sets layers itself: points whose DesiredPoint is PPP1 or PPP2
                    ' get "1" when symmetrical and "0" otherwise, all others "33" or "32",
                    ' matching the pairs the IsSymmetrical setter uses.
                    Dim bIsSymmetrical As Boolean = ClsVWFeature.Read_BooleanValueFromTKCommand(CStr(cmd.GetToolkitData("Symmetrical")))

                    Dim iThickneeToole As Integer = ThicknessToggle
                    ' The inline array holds Nothing for missing slots, which the check inside the
                    ' loop skips, so only existing sub-points are changed.
                    For Each vwf As ClsVWFeature In {PPP1, PPP2, DP1, DP2, DP3, DP4, DP5}
                        If vwf IsNot Nothing Then
                            vwf.ThicknessToggle = iThickneeToole
                            vwf.Symmetrical = CStr(bIsSymmetrical)
                            If bIsSymmetrical Then
                                If vwf.DesiredPoint = "PPP1" OrElse
                                   vwf.DesiredPoint = "PPP2" Then
                                    vwf.Layer = "1"
                                Else
                                    vwf.Layer = "33"
                                End If
                            Else
                                If vwf.DesiredPoint = "PPP1" OrElse
                                   vwf.DesiredPoint = "PPP2" Then
                                    vwf.Layer = "0"
                                Else
                                    vwf.Layer = "32"
                                End If
                            End If
                        End If
                    Next
                End If

                ' Full reads rebuild both runout points. R1 takes its validity flag from R1Valid
                ' and its name from Runout1, R2 starts with the name "R2", and both receive the
                ' normalized slice-plane normal as PlaneVector, so every vector below is built
                ' relative to that plane.
                If Not forCompareOnly Then
                    'Runout1 is only needed for: VWBF(Kantenfräser), VWBK(Tiefenschnitt), VWBM(T-Träger), VWBN(Anschweissflansch), VWBP(U-Untergurt)
                    R1Valid = ClsVWFeature.Read_BooleanValueFromTKCommand(CStr(cmd.GetToolkitData("R1Valid")))
                    R2Valid = ClsVWFeature.Read_BooleanValueFromTKCommand(CStr(cmd.GetToolkitData("R2Valid")))

                    R1RunoutPoint = New oRunoutPoint With {.IsValid = ClsVWFeature.Read_BooleanValueFromTKCommand(CStr(cmd.GetToolkitData("R1Valid"))),
                                                           .Name = CStr(cmd.GetToolkitData("Runout1"))}
                    R2RunoutPoint = New oRunoutPoint With {.Name = "R2"}

                    Dim vecEdgeDirectionR1 As New Math.SOLLETIX.Vektor3
                    Dim vecEdgeDirectionR2 As New Math.SOLLETIX.Vektor3

                    R1RunoutPoint.PlaneVector = SliceCADPlane.Vector.Normalize

                    R2RunoutPoint.PlaneVector = SliceCADPlane.Vector.Normalize

                    ' The first selection sets R1's surface and edge vectors. VWBF works from DP2:
                    ' its surface vector is DP2's vector projected into the slice plane, and the
                    ' edge starts as the plane normal crossed with that surface vector, which lies
                    ' in the plane and is perpendicular to both. That edge is then passed with the
                    ' DP2-to-DP1 direction to GetOrthoganalProjectedVector and normalized.
                    Select Case MP
                        Case "VWBF"
                            'Kantenfräser
                            'Der kleinere Abstand als DP2 auf die Ebende projiziert
                            vecEdgeDirectionR1 = (DP1.THEO.Point - DP2.THEO.Point).ToVector.Normalize

                            vecEdgeDirectionR2 = DP2.THEO.Vector.Normalize
                            R1RunoutPoint.SurfaceVector = Math.SOLLETIX.Structures.Vektor3.GetOrthoganalProjectedVectorToPlane(vecEdgeDirectionR2, R1RunoutPoint.PlaneVector, True).Normalize
                            R1RunoutPoint.EdgeVector = Math.SOLLETIX.Structures.Vektor3.Cross(R1RunoutPoint.PlaneVector, R1RunoutPoint.SurfaceVector).Normalize
                            R1RunoutPoint.EdgeVector = Math.SOLLETIX.Structures.Vektor3.GetOrthoganalProjectedVector(vecEdgeDirectionR1, R1RunoutPoint.EdgeVector).Normalize

                            ' VWBF sets DP2 and PPP2 Distance to 1, overriding what was read; the
                            ' VWBF runout point below is likewise placed exactly one unit along
                            ' the edge.
                            DP2.Distance = 1
                            PPP2.Distance = 1

                        Case Else

                            ' Every other type uses DP1's own vector as R1's surface vector and
                            ' the direction from DP1 toward DP2; the cross product with the plane
                            ' normal again gives an in-plane vector perpendicular to the surface,
                            ' which is then passed with that direction to
                            ' GetOrthoganalProjectedVector and normalized.
                            vecEdgeDirectionR1 = (-DP1.THEO.Point + DP2.THEO.Point).ToVector.Normalize  'OK VWBA, VWBH, VWBK, VWBM, VWBN, VWBP

                            R1RunoutPoint.SurfaceVector = DP1.THEO.Vector  'OK VWBA, VWBH, VWBK, VWBM, VWBN
                            R1RunoutPoint.EdgeVector = Math.SOLLETIX.Structures.Vektor3.Cross(R1RunoutPoint.PlaneVector, R1RunoutPoint.SurfaceVector)
                            R1RunoutPoint.EdgeVector = Math.SOLLETIX.Structures.Vektor3.GetOrthoganalProjectedVector(vecEdgeDirectionR1, R1RunoutPoint.EdgeVector).Normalize  'OK VWBA, VWBH, VWBK, VWBM, VWBN

                    End Select

                    ' The second selection sets R2's surface and edge vectors only for the listed
                    ' types; VWBF, VWBH and VWBK keep R2 with just its plane vector. BA, BD, BM
                    ' and BN mirror R1 from DP2: the surface vector is DP2's vector and the
                    ' direction runs from DP2 toward DP1.
                    Select Case MP
                        Case "VWBA", "VWBD", "VWBM", "VWBN"

                            vecEdgeDirectionR2 = (-DP2.THEO.Point + DP1.THEO.Point).ToVector.Normalize

                            R2RunoutPoint.SurfaceVector = DP2.THEO.Vector
                            R2RunoutPoint.EdgeVector = Math.SOLLETIX.Structures.Vektor3.Cross(R2RunoutPoint.PlaneVector, R2RunoutPoint.SurfaceVector)
                            R2RunoutPoint.EdgeVector = Math.SOLLETIX.Structures.Vektor3.GetOrthoganalProjectedVector(vecEdgeDirectionR2, R2RunoutPoint.EdgeVector).Normalize

                        ' VWBP builds R2 along the line from DP2 toward DP5: vecEdgeR2 is the
                        ' plane normal crossed with that direction, DP2's vector is passed with it
                        ' to GetOrthoganalProjectedVector to give the surface vector, and the edge
                        ' follows as for the other types. A missing DP5 throws with the command ID
                        ' in the message.
                        Case "VWBP"
                            If DP5 Is Nothing Then Throw New Exception("DP5 is nothing: " & ID)

                            vecEdgeDirectionR2 = (DP5.THEO.Point - DP2.THEO.Point).ToVector.Normalize
                            Dim vecEdgeR2 = Math.SOLLETIX.Structures.Vektor3.Cross(R2RunoutPoint.PlaneVector, vecEdgeDirectionR2).Normalize
                            R2RunoutPoint.SurfaceVector = Math.SOLLETIX.Structures.Vektor3.GetOrthoganalProjectedVector(DP2.THEO.Vector, vecEdgeR2)

                            'bei VWBP ist runout_2 der erste Vector auf die Kante projektiert
                            R2RunoutPoint.EdgeVector = Math.SOLLETIX.Structures.Vektor3.Cross(R2RunoutPoint.PlaneVector, R2RunoutPoint.SurfaceVector)
                            R2RunoutPoint.EdgeVector = Math.SOLLETIX.Structures.Vektor3.GetOrthoganalProjectedVector(vecEdgeDirectionR2, R2RunoutPoint.EdgeVector).Normalize

                            ' As for VWBF, VWBP sets DP2 and PPP2 Distance to 1, so any later
                            ' fallback point for R2 lies one unit from DP2.
                            DP2.Distance = 1
                            PPP2.Distance = 1
                    End Select


                    ' The third selection fixes the runout positions and names; each name is the
                    ' driving point's ID in parentheses, for example "(F49999_RD0001)".
                    Select Case MP
                        Case "VWBF"
                            ' VWBF computes R1 directly, one unit from DP2 along R1's edge vector;
                            ' no stored runout position is read for this type.
                            R1RunoutPoint.Point = DP2.THEO.Point + R1RunoutPoint.EdgeVector * 1

                            R1RunoutPoint.Name = $"({DP2.ID})"

                        Case "VWBK"
                            ' VWBK reads only runout 1 from the RUNOUTPNT1THEOCENTER keys. A point
                            ' at the origin, length 0, counts as not supplied and is rebuilt at
                            ' DP1 plus the edge vector times DP1.Distance and flagged
                            ' IsReadFromAutomationReturnsZero; DP1 at (100,0,0), edge (0,1,0) and
                            ' Distance 5 give (100,5,0).
                            R1RunoutPoint.Name = $"({DP1.ID})"
                            'R2RunoutPoint is implizit, derived from the Probing-Vectors
                            'Read Point from Targeted VWFeature command
                            R1RunoutPoint.Point.X = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("RUNOUTPNT1THEOCENTER.X")))
                            R1RunoutPoint.Point.Y = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("RUNOUTPNT1THEOCENTER.Y")))
                            R1RunoutPoint.Point.Z = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("RUNOUTPNT1THEOCENTER.Z")))

                            'Deal with the situation, that the automation returns Zero
                            If R1RunoutPoint.Point.Lenght = 0 Then
                                R1RunoutPoint.IsReadFromAutomationReturnsZero = True
                                R1RunoutPoint.Point = DP1.THEO.Point + R1RunoutPoint.EdgeVector * DP1.Distance
                            End If

                        ' The remaining two-sided types read both stored runouts. A non-zero R1 is
                        ' checked against the actual points: v runs from DP1's actual point to the
                        ' runout, pp from DP2's actual point to DP1's, and the angle between v and
                        ' the projection computed from pp and v decides the flag.
                        Case "VWBA", "VWBD", "VWBM", "VWBN", "VWBP"
                            R1RunoutPoint.Name = $"({DP1.ID})"
                            'Read Point from Targeted VWFeature command
                            R1RunoutPoint.Point.X = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("RUNOUTPNT1THEOCENTER.X")))
                            R1RunoutPoint.Point.Y = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("RUNOUTPNT1THEOCENTER.Y")))
                            R1RunoutPoint.Point.Z = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("RUNOUTPNT1THEOCENTER.Z")))

                            If R1RunoutPoint.Point.Lenght = 0 Then
                                R1RunoutPoint.IsReadFromAutomationReturnsZero = True
                                R1RunoutPoint.Point = DP1.THEO.Point + R1RunoutPoint.EdgeVector * DP1.Distance
                            Else
                                Dim tmp = R1RunoutPoint.Point
                                Dim p1 = DP1.ACTL.Point
                                Dim p2 = DP2.ACTL.Point
                                Dim v = (tmp - p1).ToVector
                                Dim pp = (p1 - p2).ToVector
                                Dim pp1 = Math.SOLLETIX.Structures.Point3.GetOrthoganalProjectedVector(pp, v)
                                Dim wink = Math.SOLLETIX.Structures.Vektor3.WinkelZwischen(pp1, v)
                                ' CInt rounds the angle to an integer, so anything up to 0.5
                                ' counts as 0 and sets IsRunoutpointFromAutomationIncorrect; any
                                ' other rounded value leaves the flag as it was.
                                Select Case CInt(wink)
                                    Case 0
                                        R1RunoutPoint.IsRunoutpointFromAutomationIncorrect = True
                                    Case 180
                                End Select
                            End If

                            ' R2 uses the same zero fallback as R1, built from DP2, R2's edge
                            ' vector and DP2.Distance, but has no angle check.
                            R2RunoutPoint.Name = $"({DP2.ID})"
                            'Read Point from Targeted VWFeature command
                            R2RunoutPoint.Point.X = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("RUNOUTPNT2THEOCENTER.X")))
                            R2RunoutPoint.Point.Y = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("RUNOUTPNT2THEOCENTER.Y")))
                            R2RunoutPoint.Point.Z = ClsVWFeature.Read_DoubleValueFromTKCommand(CStr(cmd.GetToolkitData("RUNOUTPNT2THEOCENTER.Z")))

                            'Deal with the situation, that the automation returns Zero
                            If R2RunoutPoint.Point.Lenght = 0 Then
                                R2RunoutPoint.IsReadFromAutomationReturnsZero = True
                                R2RunoutPoint.Point = DP2.THEO.Point + R2RunoutPoint.EdgeVector * DP2.Distance
                            End If

                        ' Among the types the constructor accepts, only VWBH arrives here: R1 is
                        ' always computed from DP1 and its edge vector, and R2's position is left
                        ' as it was created.
                        Case Else
                            'Make sure that these "Runout" points exist - when we don.t import a CSV file

                            R1RunoutPoint.Point = DP1.THEO.Point + R1RunoutPoint.EdgeVector * DP1.Distance
                            R1RunoutPoint.Name = $"({DP1.ID})"

                    End Select

                End If

                ' Symmetry is read in both modes and goes through the IsSymmetrical setter, so the
                ' layer pairs are assigned again by slot on every existing sub-point, after the
                ' compare branch above set them by DesiredPoint.
                IsSymmetrical = ClsVWFeature.Read_BooleanValueFromTKCommand(CStr(cmd.GetToolkitData("Symmetrical")))

                ' Copies this object's thickness and toggle down to every existing slot and
                ' assigns PPP2's layer once more from symmetry, "1" or "0".
                If Not String.IsNullOrWhiteSpace(CStr(ActlThickness)) Then
                    If PPP1 IsNot Nothing Then
                        PPP1.ActlThickness = ActlThickness
                        PPP1.ThicknessToggle = ThicknessToggle
                    End If
                    If PPP2 IsNot Nothing Then
                        PPP2.ActlThickness = ActlThickness
                        PPP2.ThicknessToggle = ThicknessToggle
                        If IsSymmetrical Then
                            PPP2.Layer = CStr(1)
                        Else
                            PPP2.Layer = CStr(0)
                        End If
                    End If
                    If DP1 IsNot Nothing Then
                        DP1.ActlThickness = ActlThickness
                        DP1.ThicknessToggle = ThicknessToggle
                    End If
                    If DP2 IsNot Nothing Then
                        DP2.ActlThickness = ActlThickness
                        DP2.ThicknessToggle = ThicknessToggle
                    End If
                    If DP3 IsNot Nothing Then
                        DP3.ActlThickness = ActlThickness
                        DP3.ThicknessToggle = ThicknessToggle
                    End If
                    If DP4 IsNot Nothing Then
                        DP4.ActlThickness = ActlThickness
                        DP4.ThicknessToggle = ThicknessToggle
                    End If
                    If DP5 IsNot Nothing Then
                        DP5.ActlThickness = ActlThickness
                        DP5.ThicknessToggle = ThicknessToggle
                    End If
                End If

                ' Collects the existing slots in slot order for the observable collection and its
                ' view; missing ones are left out, so the view can hold fewer than seven points.
                If PPP1 IsNot Nothing Then
                    listVWFeaturesBase.Add(PPP1)
                End If
                If PPP2 IsNot Nothing Then
                    listVWFeaturesBase.Add(PPP2)
                End If
                If DP1 IsNot Nothing Then
                    listVWFeaturesBase.Add(DP1)
                End If
                If DP2 IsNot Nothing Then
                    listVWFeaturesBase.Add(DP2)
                End If
                If DP3 IsNot Nothing Then
                    listVWFeaturesBase.Add(DP3)
                End If
                If DP4 IsNot Nothing Then
                    listVWFeaturesBase.Add(DP4)
                End If
                If DP5 IsNot Nothing Then
                    listVWFeaturesBase.Add(DP5)
                End If
                InternalPoints = New ObservableCollection(Of ClsVWFeature)(listVWFeaturesBase)
                ' GetDefaultView on a collection that implements IList yields a
                ' ListCollectionView, so the TryCast result is not Nothing here.
                InternalPointsView = TryCast(CollectionViewSource.GetDefaultView(InternalPoints), ListCollectionView)

                bRet = True

            Catch ex As Exception
                ' A failure shows an error box and returns False; fields filled before the failure
                ' keep their new values, and InternalPoints keeps its previous content.
                MessageBox.Show(ex.Message, "Read_VWContourPoint_FromCommand()", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
            Return bRet
        End Function

        ''' <summary>
        ''' Creates a new toolkit command in cmd's parent collection and fills it. The ByRef cmd is
        ''' replaced by the new command, so the caller ends up holding it; sType plus the OPR
        ''' feature's XMLPostFix goes to VWMP, so "VWBA" with an empty postfix stays "VWBA". True
        ''' comes back only if Update_VWContourPoint succeeds.
        ''' </summary>
        Public Function Write_VWContourPoint(ByRef cmd As PCDLRN.Command, sType As String, sFeatureID As String, Optional ByRef OPR As CSV_OPR = Nothing) As Boolean
            Dim bRet As Boolean = False
            Try
                Dim sPostFix As String = String.Empty
                If OPR IsNot Nothing AndAlso OPR.CSVFeature IsNot Nothing Then
                    sPostFix = OPR.CSVFeature.XMLPostFix
                End If
                Dim dtStart As DateTime = DateTime.Now
                Dim cmds As PCDLRN.Commands = cmd.Parent
                ' AddByCreationGuid is called on the parent Commands collection, so cmd must
                ' already belong to one; from here on cmd refers to the newly added command.
                cmd = cmds.AddByCreationGuid(sCreationGUID, True)
                cmd.PutToolkitData(sType & sPostFix, "VWMP")
                cmd.ID = sFeatureID
                If Update_VWContourPoint(cmd, OPR) Then
                    cmd.GetToolkitData("PPP2TheoCenter.X")
                    Dim dtEnd As DateTime = DateTime.Now
                    ' Elapsed time comes from the tick difference: 1.234 seconds is logged as
                    ' "01.234", whole seconds padded to two digits and milliseconds to three.
                    Dim tsDuration As New TimeSpan(dtEnd.Ticks - dtStart.Ticks)
                    Trace.WriteLine("Write_VWContourPoint - " & sType & " " & cmd.ID & sSeperator & CLng(System.Math.Floor(tsDuration.TotalSeconds)).ToString.PadLeft(2, "0"c) & "." & tsDuration.Milliseconds.ToString.PadLeft(3, "0"c))
                    bRet = True
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Write_VWContourPoint", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
            Return bRet
        End Function

        ''' <summary>
        ''' Pushes this object into cmd: set ID, automove data for new features, each slot or its
        ''' Skip flag with its strategy distance, the relative-measure reference, set, symmetry and
        ''' thickness toggle, then Compute and ReDraw. The OPR argument and OPR.CSVFeature are used
        ''' without checks in several places, so both must be set, as must this object's OPR for the
        ''' distance lookups.
        ''' </summary>
        Public Function Update_VWContourPoint(ByRef cmd As PCDLRN.Command, ByRef OPR As CSV_OPR) As Boolean
            Dim bRet As Boolean = False
            Try
                Dim dtStart As DateTime = DateTime.Now
                Dim cmds As PCDLRN.Commands = cmd.Parent
                cmd.PutToolkitData(SetID, "Set")
                ' Automove data is written only for newly created features. SafeDistance takes
                ' AutoMoveDistance when it is non-zero; for BOTH, a non-zero AutoMoveDistance2 is
                ' written to the same key afterwards and replaces it. AvoidanceMove codes are NONE
                ' 0, BEFORE 1, AFTER 2 and BOTH 3.
                If WriteCase = ClsVWFeature.ENUM_WRITECASE.NEW_CREATED_FEATURE Then
                    If OPR.CSVFeature.AutoMoveDistance <> 0 Then
                        cmd.PutToolkitData(OPR.CSVFeature.AutoMoveDistance, "SafeDistance")
                    End If
                    Select Case OPR.CSVFeature.AutoMoveType
                        Case ENUM_AUTOMOVE.BOTH
                            cmd.PutToolkitData(3, "AvoidanceMove")
                            If OPR.CSVFeature.AutoMoveDistance2 <> 0 Then
                                cmd.PutToolkitData(OPR.CSVFeature.AutoMoveDistance2, "SafeDistance")
                            End If
                        Case ENUM_AUTOMOVE.AFTER
                            cmd.PutToolkitData(2, "AvoidanceMove")
                        Case ENUM_AUTOMOVE.BEFORE
                            cmd.PutToolkitData(1, "AvoidanceMove")
                        Case ENUM_AUTOMOVE.NONE
                            cmd.PutToolkitData(0, "AvoidanceMove")
                    End Select
                End If

                ' ActlThickness is written from the CSV feature's Thick, and only when DP1 exists.
                If DP1 IsNot Nothing Then
                    cmd.PutToolkitData(OPR.CSVFeature.Thick, "ActlThickness")
                End If

                ' A missing point is written as its Skip flag instead. The distance parameters
                ' come from the strategy: TELRILIN_BK uses its own role names, every other strategy the
                ' PT1 and PT2 names.
                If PPP1 IsNot Nothing Then
                    PPP1.Write_VWFeature("PPP1", cmd, PPP1.CSVFeature)
                    ' Without a CSV feature or MST on this object's OPR the point is still
                    ' written, but its PPP1Distance key keeps whatever the command already held;
                    ' the same rule applies to PPP2, DP1 and DP2 below.
                    If Me.OPR.CSVFeature IsNot Nothing AndAlso Me.OPR.CSVFeature.MST IsNot Nothing Then
                        Dim sDistance As String = String.Empty
                        If OPR.CSVFeature.MST.StrategyName = "TELRILIN_BK" Then
                            sDistance = Me.OPR.CSVFeature.MST.FindParamValueByRolename("TELRILIN_DIST_PRE_PROBING_PT_BK")
                        Else
                            sDistance = Me.OPR.CSVFeature.MST.FindParamValueByRolename("TELRILIN_DIST_PRE_PROBING_PT1")
                        End If
                        cmd.PutToolkitData(sDistance, "PPP1Distance")
                    End If
                Else
                    cmd.PutToolkitData(True, "PPP1Skip")
                End If

                If PPP2 IsNot Nothing Then
                    PPP2.Write_VWFeature("PPP2", cmd, PPP2.CSVFeature)
                    If Me.OPR.CSVFeature IsNot Nothing AndAlso Me.OPR.CSVFeature.MST IsNot Nothing Then
                        Dim sDistance As String = String.Empty
                        ' For TELRILIN_BK, PPP2 and DP2 both take TELRILIN_OFFSET_PROBING_PT.
                        If OPR.CSVFeature.MST.StrategyName = "TELRILIN_BK" Then
                            sDistance = Me.OPR.CSVFeature.MST.FindParamValueByRolename("TELRILIN_OFFSET_PROBING_PT")
                        Else
                            sDistance = Me.OPR.CSVFeature.MST.FindParamValueByRolename("TELRILIN_DIST_PRE_PROBING_PT2")
                        End If
                        cmd.GetToolkitData("PPP2TheoCenter.X")
                        cmd.PutToolkitData(sDistance, "PPP2Distance")
                    End If
                Else
                    cmd.PutToolkitData(True, "PPP2Skip")
                End If

                If DP1 IsNot Nothing Then
                    ' The comparison is with the enum's zero value; only then does DP1 receive the
                    ' wrapper stored by the last read, which is Nothing unless
                    ' Read_VWContourPoint_FromCommand ran on this object.
                    If WriteCase = 0 Then
                        DP1.wCommandToFindAlignment = WrappedCmd
                    End If
                    DP1.Write_VWFeature("DP1", cmd, DP1.CSVFeature)
                    If Me.OPR.CSVFeature IsNot Nothing AndAlso Me.OPR.CSVFeature.MST IsNot Nothing Then
                        Dim sDistance As String = String.Empty
                        If OPR.CSVFeature.MST.StrategyName = "TELRILIN_BK" Then
                            sDistance = Me.OPR.CSVFeature.MST.FindParamValueByRolename("TELRILIN_DIST_FORM_PT_BK")
                        Else
                            sDistance = Me.OPR.CSVFeature.MST.FindParamValueByRolename("TELRILIN_DIST_FORM_PT1")
                        End If
                        cmd.PutToolkitData(sDistance, "DP1Distance")
                    End If
                Else
                    cmd.PutToolkitData(True, "DP1Skip")
                End If

                If DP2 IsNot Nothing Then
                    If WriteCase = 0 Then
                        DP2.wCommandToFindAlignment = WrappedCmd
                    End If
                    DP2.Write_VWFeature("DP2", cmd, DP2.CSVFeature)
                    If Me.OPR.CSVFeature IsNot Nothing AndAlso Me.OPR.CSVFeature.MST IsNot Nothing Then
                        Dim sDistance As String = String.Empty
                        If OPR.CSVFeature.MST.StrategyName = "TELRILIN_BK" Then
                            sDistance = Me.OPR.CSVFeature.MST.FindParamValueByRolename("TELRILIN_OFFSET_PROBING_PT")
                        Else
                            sDistance = Me.OPR.CSVFeature.MST.FindParamValueByRolename("TELRILIN_DIST_FORM_PT2")
                        End If
                        cmd.PutToolkitData(sDistance, "DP2Distance")
                    End If
                Else
                    cmd.PutToolkitData(True, "DP2Skip")
                End If

                ' DP3 to DP5 carry no distance parameter; only their own data or their Skip flag
                ' is written.
                If DP3 IsNot Nothing Then
                    If WriteCase = 0 Then
                        DP3.wCommandToFindAlignment = WrappedCmd
                    End If
                    DP3.Write_VWFeature("DP3", cmd, DP3.CSVFeature)
                Else
                    cmd.PutToolkitData(True, "DP3Skip")
                End If

                If DP4 IsNot Nothing Then
                    If WriteCase = 0 Then
                        DP4.wCommandToFindAlignment = WrappedCmd
                    End If
                    DP4.Write_VWFeature("DP4", cmd, DP4.CSVFeature)
                Else
                    cmd.PutToolkitData(True, "DP4Skip")
                End If

                If DP5 IsNot Nothing Then
                    If WriteCase = 0 Then
                        DP5.wCommandToFindAlignment = WrappedCmd
                    End If
                    DP5.Write_VWFeature("DP5", cmd, DP5.CSVFeature)
                Else
                    cmd.PutToolkitData(True, "DP5Skip")
                End If

                ' RMeas.ID names a CSV feature in the OPR's parent list. A toolkit command gives
                ' the reference "command.ITEM[id]", for example "K1.ITEM[P12]", which
                ' Convert_ToCSV_OPR later splits back to "P12"; a plain command uses the ID
                ' itself.
                If RMeas.ID IsNot Nothing Then
                    Dim CSVFeatures As ClsCSVFeatures = OPR.CSVFeature.Parent
                    Dim sRMEASID As String = String.Empty
                    Dim RMEASCSVFeature As ClsCSVFeature = CSVFeatures.FindCSVFeatureByName(RMeas.ID)
                    If RMEASCSVFeature IsNot Nothing Then
                        Dim sCmdName As String = RMEASCSVFeature.CSVFeatureName
                        ' A feature measured inside a contour point is found through its parent
                        ' OPR's name rather than its own; a missing parent OPR, or no command
                        ' under the chosen name, throws and the update returns False.
                        If RMEASCSVFeature.IsMeasuredAsFeatureInsideAContourPoint Then
                            Dim ParentOPR As CSV_OPR = RMEASCSVFeature.OPR
                            If ParentOPR Is Nothing Then
                                Throw New Exception("VWFeature - Write_VWFeature() RMEASCSVFeature.ParentOPR is nothing")
                            End If
                            sCmdName = ParentOPR.Name
                        End If
                        Dim RMEASCmd As PCDLRN.Command = cmds.Item(sCmdName)
                        If RMEASCmd Is Nothing Then
                            Throw New Exception("VWFeature - Write_VWFeature() cmds.Item(ParentOPR.Name) is nothing")
                        End If
                        If RMEASCmd.IsToolkitCommand Then
                            sRMEASID = RMEASCmd.ID & ".ITEM[" & RMeas.ID & "]"
                        Else
                            sRMEASID = RMeas.ID
                        End If
                    End If
                    ' Nothing is written when the CSV feature was not found; otherwise RMEASTYPE 1
                    ' and the same reference go to all four reference keys.
                    If Not String.IsNullOrEmpty(sRMEASID) Then
                        cmd.PutToolkitData(1, "RMEASTYPE")
                        cmd.PutToolkitData(sRMEASID, "RELATIVEMEASUREFEATURE")
                        cmd.PutToolkitData(sRMEASID, "RELATIVEMEASUREFEATUREX")
                        cmd.PutToolkitData(sRMEASID, "RELATIVEMEASUREFEATUREY")
                        cmd.PutToolkitData(sRMEASID, "RELATIVEMEASUREFEATUREZ")
                    End If
                End If

                If OPR.CSVFeature IsNot Nothing AndAlso OPR.CSVFeature.ParentCSV_SET IsNot Nothing Then
                    cmd.PutToolkitData(OPR.CSVFeature.ParentCSV_SET.ID, "SET")
                End If
                ' Only True is written to Symmetrical here; for a non-symmetrical feature the key
                ' keeps whatever value the command already had.
                If OPR.CSVFeature.IsSymmetrical Then
                    cmd.PutToolkitData(True, "Symmetrical")
                End If
                ' ThicknessToggle is 1 for features marked for a flipped vector and 0 otherwise;
                ' Read_VWContourPoint_FromCommand reads it back into ThicknessToggle.
                If OPR.CSVFeature.IsMarkedForFlipVector Then
                    cmd.PutToolkitData(1, "ThicknessToggle")
                Else
                    cmd.PutToolkitData(0, "ThicknessToggle")
                End If

                cmd.GetToolkitData("PPP2TheoCenter.X")
                ' Compute and ReDraw come after every PutToolkitData above, so they see the
                ' complete set of values for this command.
                cmd.Compute()
                cmd.ReDraw()
                cmd.GetToolkitData("PPP2TheoCenter.X")
                bRet = True
                Dim dtEnd As DateTime = DateTime.Now
                Dim tsDuration As New TimeSpan(dtEnd.Ticks - dtStart.Ticks)
                ' The trace reads VWMP back from the command, so it shows the type together with
                ' any postfix Write_VWContourPoint added.
                Trace.WriteLine("Update_VWContourPoint - " & cmd.GetToolkitData("VWMP").ToString & " " & cmd.ID & sSeperator & CLng(System.Math.Floor(tsDuration.TotalSeconds)).ToString.PadLeft(2, "0"c) & "." & tsDuration.Milliseconds.ToString.PadLeft(3, "0"c))
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Update_VWContourPoint", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
            Return bRet
        End Function

        ''' <summary>
        ''' Writes a minimal XML file: a declaration, a comment and one empty Command element whose
        ''' CTN attribute carries the type value; the caller owns the stream and closes it.
        ''' </summary>
        Public Function XMLSerializeToFile(SR As IO.StreamWriter) As Boolean
            Dim bRet As Boolean = False
            Const sCommand As String = "Command"
            Try
                SR.WriteLine("<?xml version=""1.0"" ?>")
                SR.WriteLine("<!-- Toolkit Feature  -->")
                SR.WriteLine("<" & sCommand & " Type=""ToolKit Feature"" CTN=""" & MP & """ UID=""" & CStr(UID.Lo + UID.Hi) & """>")
                SR.WriteLine("</" & sCommand & ">")
                bRet = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Public Function XMLSerializeToFile", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
            Return bRet
        End Function

        ''' <summary>
        ''' Builds a CSV_OPR from this contour point: rebuilds ExecutionOrder, converts each point
        ''' into a CSV feature with a CSV role name, attaches distances and the measure reference to
        ''' the FORM_PT1 feature, and optionally adds a section plane. Nothing is returned if
        ''' anything throws. _PlaneCnt is ByRef; when it is not -1 it serves as a running counter
        ''' the caller keeps across contour points.
        ''' </summary>
        Public Function Convert_ToCSV_OPR(Optional ByRef _PlaneCnt As Integer = -1) As CSV_OPR
            Dim CSV_OPR As CSV_OPR = Nothing
            Dim newCSVFeature As ClsCSVFeature
            Try
                i_OPR = New CSV_OPR
                i_OPR.WrappedCmd = WrappedCmd
                i_OPR.Name = ID
                i_OPR.IsSymmetrical = IsSymmetrical
                i_OPR.ParentCSV_SET.ID = SetID

                ' Rebuilding here also reassigns roles and may turn Temp IDs into parent-based IDs
                ' before any conversion, so the CSV features carry those final IDs.
                CreateList_FeatureInExecutionOrder(MP)

                For Each vwFeature In ExecutionOrder
                    newCSVFeature = vwFeature.Convert_ToCSVFeature(Me, -1)
                    newCSVFeature.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_vector_feature

                    ' Pre-probing PT1, PT2 and FORM_PT1 roles receive TELRILIN_DIST_ names, all
                    ' others keep their role text; only FORM_PT1 also gets the constant-point
                    ' image and the MST built below.
                    Select Case vwFeature.RoleName
                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT1
                            newCSVFeature.RoleName = "TELRILIN_DIST_PRE_PROBING_PT1"

                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT2
                            newCSVFeature.RoleName = "TELRILIN_DIST_PRE_PROBING_PT2"

                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT2
                            newCSVFeature.RoleName = "TELRILIN_FORM_PT2"

                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_CORNER_PT
                            newCSVFeature.RoleName = "TELRILIN_CORNER_PT"

                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_CORNER_PLN
                            newCSVFeature.RoleName = "TELRILIN_CORNER_PLN"

                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_TNG_PT
                            newCSVFeature.RoleName = "TELRILIN_TNG_PT"

                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_CUT_PT
                            newCSVFeature.RoleName = "TELRILIN_PRE_PROBING_CUT_PT"

                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_CUT_PT
                            newCSVFeature.RoleName = "TELRILIN_CUT_PT"

                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_MID_PT
                            newCSVFeature.RoleName = "TELRILIN_PRE_PROBING_MID_PT"

                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_MID_TNG_PT
                            newCSVFeature.RoleName = "TELRILIN_MID_TNG_PT"

                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_MID_PT
                            newCSVFeature.RoleName = "TELRILIN_MID_PT"

                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_CORNER_TNG_PT
                            newCSVFeature.RoleName = "TELRILIN_CORNER_TNG_PT"

                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_EDGE_MID_PT
                            newCSVFeature.RoleName = "TELRILIN_EDGE_MID_PT"

                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_TNG_PT
                            newCSVFeature.RoleName = "TELRILIN_PRE_PROBING_TNG_PT"

                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_FORM_PT1
                            newCSVFeature.RoleName = "TELRILIN_PRE_PROBING_FORM_PT1"

                        Case ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1
                            newCSVFeature.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.const_point
                            newCSVFeature.RoleName = "TELRILIN_DIST_FORM_PT1"
                            Dim MST1 As New oCSV_MST

                            ' Distances use width 6 with three decimals in the current culture, so
                            ' 2.5 becomes " 2.500" and 12.25 becomes "12.250". BF, BH and BP carry
                            ' only the PT1 pair, BK uses its _BK names plus DP2's distance as the
                            ' offset, and BN writes a fixed 3 for both pre-probing distances.
                            Select Case Me.MP
                                Case "VWBA", "VWBD"
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_FORM_PT1", String.Format("{0,6:0.000}", DP1.Distance)))
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_PRE_PROBING_PT1", String.Format("{0,6:0.000}", PPP1.Distance)))
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_FORM_PT2", String.Format("{0,6:0.000}", DP2.Distance)))
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_PRE_PROBING_PT2", String.Format("{0,6:0.000}", PPP2.Distance)))

                                Case "VWBF"
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_FORM_PT1", String.Format("{0,6:0.000}", DP1.Distance)))
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_PRE_PROBING_PT1", String.Format("{0,6:0.000}", PPP1.Distance)))

                                Case "VWBH"
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_FORM_PT1", String.Format("{0,6:0.000}", DP1.Distance)))
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_PRE_PROBING_PT1", String.Format("{0,6:0.000}", PPP1.Distance)))

                                Case "VWBK"
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_FORM_PT_BK", String.Format("{0,6:0.000}", DP1.Distance)))
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_PRE_PROBING_PT_BK", String.Format("{0,6:0.000}", PPP1.Distance)))
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_OFFSET_PROBING_PT", String.Format("{0,6:0.000}", DP2.Distance)))

                                Case "VWBM"
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_FORM_PT1", String.Format("{0,6:0.000}", DP1.Distance)))
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_PRE_PROBING_PT1", String.Format("{0,6:0.000}", PPP1.Distance)))
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_FORM_PT2", String.Format("{0,6:0.000}", DP2.Distance)))
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_PRE_PROBING_PT2", String.Format("{0,6:0.000}", PPP2.Distance)))

                                Case "VWBN"
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_FORM_PT1", String.Format("{0,6:0.000}", DP1.Distance)))
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_PRE_PROBING_PT1", String.Format("{0,6:0.000}", 3)))
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_FORM_PT2", String.Format("{0,6:0.000}", DP2.Distance)))
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_PRE_PROBING_PT2", String.Format("{0,6:0.000}", 3)))

                                Case "VWBP"
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_FORM_PT1", String.Format("{0,6:0.000}", DP1.Distance)))
                                    MST1.ParamPairs.Add(New oParamPair("TELRILIN_DIST_PRE_PROBING_PT1", String.Format("{0,6:0.000}", PPP1.Distance)))

                                Case Else
                                    Throw New Exception("Not yet supported: " & MP)
                            End Select
                            'Geändert 18.1.2020
                            If RMeas.Type = oRMEAS.RMEAS_TYPE.RMEAS_SINGLE Then
                                RMeas.IDExport = RMeas.ID
                            ElseIf RMeas.Type = oRMEAS.RMEAS_TYPE.RMEAS_MULTI Then
                                ' In the multi case each non-empty axis overwrites the previous
                                ' one, so Z wins over Y over X: IDX "A", empty IDY and IDZ "C"
                                ' give "C".
                                If Not String.IsNullOrEmpty(RMeas.IDX) Then RMeas.IDExport = RMeas.IDX
                                If Not String.IsNullOrEmpty(RMeas.IDY) Then RMeas.IDExport = RMeas.IDY
                                If Not String.IsNullOrEmpty(RMeas.IDZ) Then RMeas.IDExport = RMeas.IDZ
                            End If

                            If Not String.IsNullOrEmpty(RMeas.IDExport) Then
                                ' A toolkit reference like "K1.ITEM[P12]" splits into three pieces
                                ' and keeps "P12"; a plain ID yields one piece and stays whole.
                                Dim parts As String() = RMeas.IDExport.Split(BracketSeparators)
                                If parts.Length = 3 Then RMeas.IDExport = parts(1)
                                ' The numeric part of the format has no effect on a string
                                ' argument, which is only right-aligned to six characters, so
                                ' "P12" is stored as "   P12".
                                MST1.ParamPairs.Add(New oParamPair("TELRILIN_MEASURE_REF", String.Format("{0,6:0.000}", RMeas.IDExport)))
                            End If

                            newCSVFeature.MST = MST1

                    End Select

                    ' Every converted point is added in ExecutionOrder order, with only the
                    ' FORM_PT1 one carrying an MST.
                    i_OPR.FeatureInExecutionOrder.Add(newCSVFeature)

                Next


                ' The OPR's own feature is a separate conversion of DP1, not one of the objects in
                ' FeatureInExecutionOrder; a missing DP1 throws here and the method returns
                ' Nothing.
                i_OPR.CSVFeature = DP1.Convert_ToCSVFeature(Me, -1)

                ' A section plane is added only when a counter is passed and ID matches RegexVW;
                ' ID then needs at least five characters. The counter is raised first, and the
                ' name is "E", characters 1 to 4 of ID, the counter padded to four digits and five
                ' underscores: a matching ID "F49999_RD0001" with counter 0 gives
                ' "E49990001_____".
                If _PlaneCnt <> -1 Then
                    'Add Plane as CSVFeature
                    Dim TELRILIN_BK_Part = ID
                    If SharedCompiledRegex.RegexVW.Match(ID).Success = True Then
                        _PlaneCnt += 1
                        TELRILIN_BK_Part = ID.Substring(1, 4)
                        Dim newCSVFeature_Plane = New ClsCSVFeature With {.CSVFeatureName = "E" & TELRILIN_BK_Part & _PlaneCnt.ToString.PadLeft(4, "0"c) & "_____",
                            .X = SliceCADPlane.X.ToString(sCoordFormat),
                            .Y = SliceCADPlane.Y.ToString(sCoordFormat),
                            .Z = SliceCADPlane.Z.ToString(sCoordFormat),
                            .I = SliceCADPlane.I.ToString("F7"),
                            .J = SliceCADPlane.J.ToString("F7"),
                            .K = SliceCADPlane.K.ToString("F7"),
                            .Thick = String.Empty,
                            .PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.auto_plane_feature,
                            .CSVFeatureType = "PLN"}

                        ' The plane is kept on this object and its name pushed to every existing
                        ' slot through SliceCADPlaneID; its coordinates keep three decimals and
                        ' its vector seven.
                        SliceCADPlaneCSVFeature = newCSVFeature_Plane
                        SliceCADPlaneID = newCSVFeature_Plane.CSVFeatureName
                        i_OPR.CSVFeature.SectionCutPlane = newCSVFeature_Plane
                        ' The plane's layer follows symmetry, "1" or "0", the same pair the
                        ' pre-probing points use.
                        If IsSymmetrical Then
                            i_OPR.CSVFeature.SectionCutPlane.Layer = CStr(1)
                        Else
                            i_OPR.CSVFeature.SectionCutPlane.Layer = CStr(0)
                        End If
                    End If
                End If

                ' For contour-point types the OPR becomes TELRILIN_EDGE and each converted point
                ' is marked as measured inside a contour point, which Update_VWContourPoint reads
                ' when it resolves a reference through the parent OPR's name.
                If VerifyIf.IsVWContourPoint(MP) Then
                    i_OPR.OperationType = "TELRILIN_EDGE"
                    For Each PPFeat In i_OPR.FeatureInExecutionOrder
                        PPFeat.IsMeasuredAsFeatureInsideAContourPoint = True
                    Next
                End If
                i_OPR.IsSymmetrical = IsSymmetrical
                i_OPR.PCDFeatureBitmapSourceUri = Resources.GlobalImageSourceUriClass.Konturpunkt

                CSV_OPR = i_OPR
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Convert_ToCSV_OPR()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return CSV_OPR
        End Function
        ''' <summary>
        ''' Returns DP1's conversion with Parent passed through; the plane counter is not used by
        ''' this overload.
        ''' </summary>
        Public Function Convert_ToCSVFeature(Parent As Object, Optional ByRef _PlaneCnt As Integer = -1) As ClsCSVFeature
            Return DP1.Convert_ToCSVFeature(Parent, -1)
        End Function
        Public Function Create_FromCSVFeature(CSVFeature As ClsCSVFeature) As IVWFeature Implements IVWFeature.Create_FromCSVFeature
            Dim VWFeature As IVWFeature = Nothing
            Return VWFeature
        End Function

        ''' <summary>
        ''' Reads SafeMovePnt X, Y and Z. An empty entry leaves that coordinate at the new point's
        ''' initial value, and a non-numeric one makes CDbl throw, so the error box appears and
        ''' Nothing is returned. CDbl parses with the current culture, matching the CStr used by the
        ''' writer below, and each value is appended to the shared list.
        ''' </summary>
        Private Shared Function ReadTheSafeMovePointForAContourFeature(ByVal Cmd As PCDLRN.Command) As oPoint
            Dim retPnt As oPoint = Nothing
            Try
                Dim PnToBeRead As New oPoint
                Dim strSafeMovePntX = CStr(Cmd.GetToolkitData("SafeMovePnt.X"))
                strSafeMovePntX = CStr(Cmd.GetToolkitData("SafeMovePnt.X"))
                Dim strSafeMovePntY As String = CStr(Cmd.GetToolkitData("SafeMovePnt.Y"))
                Dim strSafeMovePntZ As String = CStr(Cmd.GetToolkitData("SafeMovePnt.Z"))
                If Not String.IsNullOrWhiteSpace(strSafeMovePntX) Then PnToBeRead.X = CDbl(strSafeMovePntX)
                If Not String.IsNullOrWhiteSpace(strSafeMovePntY) Then PnToBeRead.Y = CDbl(strSafeMovePntY)
                If Not String.IsNullOrWhiteSpace(strSafeMovePntZ) Then PnToBeRead.Z = CDbl(strSafeMovePntZ)

                _PropertiesStringList.Add("SafeMovePnt.X = " & CStr(PnToBeRead.X))
                _PropertiesStringList.Add("SafeMovePnt.Y = " & CStr(PnToBeRead.Y))
                _PropertiesStringList.Add("SafeMovePnt.Z = " & CStr(PnToBeRead.Z))

                retPnt = PnToBeRead

            Catch ex As Exception
                MessageBox.Show(ex.Message, "ReadTheSafeMovePointForAContourFeature", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
            Return retPnt
        End Function
        ''' <summary>
        ''' Writes the three coordinates as strings formatted in the current culture, which the
        ''' reader parses back with CDbl under the same culture; False comes back if any write
        ''' throws.
        ''' </summary>
        Private Shared Function WriteTheSafeMovePointForAContourFeature(ByVal SafeMovePnt As oXYZ, ByRef Cmd As PCDLRN.Command) As Boolean
            Dim bRet As Boolean = False
            Try
                Cmd.PutToolkitData(CStr(SafeMovePnt.X), "SafeMovePnt.X")
                Cmd.PutToolkitData(CStr(SafeMovePnt.Y), "SafeMovePnt.Y")
                Cmd.PutToolkitData(CStr(SafeMovePnt.Z), "SafeMovePnt.Z")
                bRet = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "WriteTheSafeMovePointForAContourFeature", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
            Return bRet
        End Function
        ''' <summary>
        ''' Maps a temporary ID onto its parent: an ID starting with "Temp" becomes parent plus
        ''' suffix, so "Temp242", "F49999_RD0001" and "_01" give "F49999_RD0001_01", while any other
        ''' ID comes back unchanged. A Nothing ID throws inside the Try, shows the warning and
        ''' Nothing is returned.
        ''' </summary>
        Private Shared Function Create_IDFromTempPoint(sFeatureID As String, sParentFeatureID As String, sSuffix As String) As String
            Dim sRet As String = sFeatureID
            Try
                'TELRILIN_PRE_PROBING_PT1
                'TELRILIN_PRE_PROBING_PT2,
                'TELRILIN_PRE_PROBING_TNG_PT
                'TELRILIN_PRE_PROBING_MID_PT
                'TELRILIN_PRE_PROBING_FORM_PT1

                'The ID of the DP Feature is used as the parent, i.e.
                '•	F49999_RD0001_01 for the first PP
                '•	F49999_RD0001_02 for the second PP
                '•	and so on for any additional PPs
                'RD0001 is the ID of the DP which matches to the PP.

                'IDXX
                'IDYY
                'ID3
                'ID4
                'ID3MID
                'IDxMID
                'Temp242

                If sFeatureID.StartsWith("Temp") Then
                    sRet = sParentFeatureID & sSuffix
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "VWContourPoint - Create_IDFromTempPoint()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return sRet
        End Function

        ''' <summary>
        ''' Rebuilds ExecutionOrder for the given type and gives each point the role it has in that
        ''' type. Both the toolkit name ("VWBA") and the strategy name ("TELRILIN_BA") are accepted,
        ''' except for VWBD. Temp IDs of pre-probing points derive from DP1 or DP2, so those must
        ''' exist whenever a pre-probing point does.
        ''' </summary>
        Private Sub CreateList_FeatureInExecutionOrder(sTKFeatureType As String)
            Try
                ' Clearing first means an unknown type leaves the list empty, and
                ' Convert_ToCSV_OPR then converts no points.
                ExecutionOrder.Clear()

                Dim arrRunoutSurface As String() = Array.Empty(Of String)()
                Dim arrRunoutEdge As String() = Array.Empty(Of String)()

                Select Case sTKFeatureType
                    Case "VWBA", "TELRILIN_BA"
                        arrRunoutSurface = {"TELRILIN_PRE_PROBING_PT1", "TELRILIN_PRE_PROBING_PT2", "TELRILIN_FORM_PT1", "TELRILIN_FORM_PT2"}
                        arrRunoutEdge = {"TELRILIN_PRE_PROBING_PT1", "TELRILIN_PRE_PROBING_PT2", "TELRILIN_FORM_PT1", "TELRILIN_FORM_PT2"}


                        If PPP1 IsNot Nothing Then
                            ExecutionOrder.Add(PPP1)
                            PPP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT1
                            ' Here PPP1's Temp ID derives from DP1 and PPP2's from DP2, both with
                            ' "_01"; a Nothing DP1 or DP2 throws and the list stays as far as it
                            ' got.
                            PPP1.ID = Create_IDFromTempPoint(PPP1.ID, DP1.ID, "_01")
                        End If
                        If PPP2 IsNot Nothing Then
                            ExecutionOrder.Add(PPP2)
                            PPP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT2
                            PPP2.ID = Create_IDFromTempPoint(PPP2.ID, DP2.ID, "_01")
                        End If
                        If DP1 IsNot Nothing Then
                            ExecutionOrder.Add(DP1)
                            DP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1
                        End If
                        If DP2 IsNot Nothing Then
                            ExecutionOrder.Add(DP2)
                            DP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT2
                        End If


                    ' Roles are assigned so that DP1 is the TNG point and DP2 is FORM_PT1, which
                    ' is why Write_ToCSVFile makes DP2 the carrier for this type.
                    Case "VWBF", "TELRILIN_BF"
                        arrRunoutSurface = {"TELRILIN_PRE_PROBING_TNG_PT", "TELRILIN_PRE_PROBING_FORM_PT1", "TELRILIN_TNG_PT", "TELRILIN_FORM_PT1"}
                        arrRunoutEdge = {"TELRILIN_TNG_PT", "TELRILIN_FORM_PT1"}

                        If PPP1 IsNot Nothing Then
                            ExecutionOrder.Add(PPP1)
                            PPP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_TNG_PT
                            PPP1.ID = Create_IDFromTempPoint(PPP1.ID, DP1.ID, "_01")
                            ' RunoutOrbitalDef must be the parent ID instead of the rbr-file (e.g. L69572 as stored in KSP-file)!!! 
                            PPP1.T1 = String.Empty
                            PPP1.T2 = String.Empty
                            PPP1.T3 = String.Empty
                        End If
                        If PPP2 IsNot Nothing Then
                            ExecutionOrder.Add(PPP2)
                            PPP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_FORM_PT1
                            PPP2.ID = Create_IDFromTempPoint(PPP2.ID, DP2.ID, "_01")
                            ' RunoutOrbitalDef must be the parent ID instead of the rbr-file (e.g. L69572 as stored in KSP-file)!!! 
                            PPP2.T1 = String.Empty
                            PPP2.T2 = String.Empty
                            PPP2.T3 = String.Empty
                        End If
                        If DP1 IsNot Nothing Then
                            ExecutionOrder.Add(DP1)
                            DP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_TNG_PT
                        End If
                        If DP2 IsNot Nothing Then
                            ExecutionOrder.Add(DP2)
                            DP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1
                        End If


                    Case "VWBK", "TELRILIN_BK"
                        'VWBK - Tiefenschnitt
                        arrRunoutSurface = {"TELRILIN_PRE_PROBING_PT1", "TELRILIN_PRE_PROBING_CUT_PT", "TELRILIN_FORM_PT1", "TELRILIN_CUT_PT"}
                        arrRunoutEdge = {"TELRILIN_PRE_PROBING_PT1", "TELRILIN_CUT_PT", "TELRILIN_FORM_PT1"}

                        If PPP1 IsNot Nothing Then
                            ExecutionOrder.Add(PPP1)
                            PPP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT1
                            PPP1.ID = Create_IDFromTempPoint(PPP1.ID, DP1.ID, "_01")
                        End If
                        If PPP2 IsNot Nothing Then
                            ExecutionOrder.Add(PPP2)
                            PPP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_CUT_PT
                            PPP2.ID = Create_IDFromTempPoint(PPP2.ID, DP2.ID, "_01")
                        End If
                        If DP1 IsNot Nothing Then
                            ExecutionOrder.Add(DP1)
                            DP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1
                        End If
                        If DP2 IsNot Nothing Then
                            ExecutionOrder.Add(DP2)
                            DP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_CUT_PT
                        End If

                    Case "VWBH", "TELRILIN_BH"
                        arrRunoutSurface = {"TELRILIN_PRE_PROBING_PT1", "TELRILIN_PRE_PROBING_MID_PT", "TELRILIN_FORM_PT1", "TELRILIN_MID_PT", "TELRILIN_TNG_PT", "TELRILIN_MID_TNG_PT"}
                        arrRunoutEdge = {"TELRILIN_PRE_PROBING_PT1", "TELRILIN_MID_PT", "TELRILIN_FORM_PT1"}

                        If PPP1 IsNot Nothing Then
                            ExecutionOrder.Add(PPP1)
                            PPP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT1
                            PPP1.ID = Create_IDFromTempPoint(PPP1.ID, DP1.ID, "_01")
                        End If
                        If PPP2 IsNot Nothing Then
                            ExecutionOrder.Add(PPP2)
                            PPP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_MID_PT
                            PPP2.ID = Create_IDFromTempPoint(PPP2.ID, DP2.ID, "_01")
                        End If
                        If DP1 IsNot Nothing Then
                            ExecutionOrder.Add(DP1)
                            DP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1
                        End If
                        If DP2 IsNot Nothing Then
                            ExecutionOrder.Add(DP2)
                            DP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_MID_PT
                        End If
                        If DP3 IsNot Nothing Then
                            ' A skipped DP3 or DP4 stays out of the list and keeps the role it had
                            ' before.
                            If DP3.Skip = False Then
                                ExecutionOrder.Add(DP3)
                                DP3.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_TNG_PT
                            End If
                        End If

                        If DP4 IsNot Nothing Then
                            If DP4.Skip = False Then
                                ExecutionOrder.Add(DP4)
                                DP4.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_MID_TNG_PT
                            End If
                        End If

                    ' DP2 and DP3 come before DP1 in this order, and both pre-probing IDs derive
                    ' from DP1 with "_01" and "_02", so PPP2 "Temp7" becomes "F49999_RD0001_02"
                    ' for DP1 "F49999_RD0001".
                    Case "VWBN", "TELRILIN_BN"
                        ' VWBN - Platte BN
                        arrRunoutSurface = {"TELRILIN_PRE_PROBING_PT1", "TELRILIN_PRE_PROBING_PT2", "TELRILIN_FORM_PT2", "TELRILIN_TNG_PT", "TELRILIN_FORM_PT1", "TELRILIN_CORNER_TNG_PT", "TELRILIN_CORNER_PLN"}
                        arrRunoutEdge = {"TELRILIN_PRE_PROBING_PT1", "TELRILIN_PRE_PROBING_PT2", "TELRILIN_FORM_PT2", "TELRILIN_TNG_PT", "TELRILIN_FORM_PT1", "TELRILIN_CORNER_PLN"}

                        If PPP1 IsNot Nothing Then
                            ExecutionOrder.Add(PPP1)
                            PPP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT1
                            PPP1.ID = Create_IDFromTempPoint(PPP1.ID, DP1.ID, "_01")
                        End If
                        If PPP2 IsNot Nothing Then
                            ExecutionOrder.Add(PPP2)
                            PPP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT2
                            PPP2.ID = Create_IDFromTempPoint(PPP2.ID, DP1.ID, "_02")
                        End If
                        If DP2 IsNot Nothing Then
                            ExecutionOrder.Add(DP2)
                            DP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT2
                        End If
                        If DP3 IsNot Nothing Then
                            ExecutionOrder.Add(DP3)
                            DP3.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_TNG_PT
                        End If

                        If DP1 IsNot Nothing Then
                            ExecutionOrder.Add(DP1)
                            DP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1
                        End If

                        If DP4 IsNot Nothing Then
                            ExecutionOrder.Add(DP4)
                            DP4.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_CORNER_TNG_PT
                        End If

                        'Die Fläche DP5 steht für die Planarität - TELRILIN_CORNER_PLN
                        If DP5 Is Nothing Then
                            ' A missing corner plane is created when DP4 and DP1 exist: it copies
                            ' DP4's THEO position and vector, takes this object's layer and
                            ' symmetry, and is named DP1's ID plus "_03". Once stored, DP5 is no
                            ' longer Nothing, so a later call neither rebuilds nor adds it here.
                            If DP4 IsNot Nothing AndAlso
                               DP1 IsNot Nothing Then
                                DP5 = New ClsVWFeature With {
                                    .MP = MP,
                                    .RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_CORNER_PLN,
                                    .Layer = Me.Layer,
                                    .Symmetrical = CStr(Me.IsSymmetrical),
                                    .ID = DP1.ID & "_03"
                                }
                                DP5.THEO.X = DP4.THEO.X
                                DP5.THEO.Y = DP4.THEO.Y
                                DP5.THEO.Z = DP4.THEO.Z
                                DP5.THEO.I = DP4.THEO.I
                                DP5.THEO.J = DP4.THEO.J
                                DP5.THEO.K = DP4.THEO.K
                                ExecutionOrder.Add(DP5)
                            End If
                        End If


                    ' As in VWBN, PPP2's Temp ID derives from DP1 with "_02" rather than from DP2.
                    Case "VWBM", "TELRILIN_BM"
                        ' VWBM - Doppelt-T-Träger
                        arrRunoutSurface = {"TELRILIN_PRE_PROBING_PT1", "TELRILIN_PRE_PROBING_PT2", "TELRILIN_FORM_PT1", "TELRILIN_FORM_PT2", "TELRILIN_TNG_PT"}

                        arrRunoutEdge = {"TELRILIN_PRE_PROBING_PT1", "TELRILIN_PRE_PROBING_PT2", "TELRILIN_FORM_PT1", "TELRILIN_FORM_PT2", "TELRILIN_TNG_PT"}
                        If PPP1 IsNot Nothing Then
                            ExecutionOrder.Add(PPP1)
                            PPP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT1
                            PPP1.ID = Create_IDFromTempPoint(PPP1.ID, DP1.ID, "_01")
                        End If
                        If PPP2 IsNot Nothing Then
                            ExecutionOrder.Add(PPP2)
                            PPP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT2
                            PPP2.ID = Create_IDFromTempPoint(PPP2.ID, DP1.ID, "_02")
                        End If
                        If DP1 IsNot Nothing Then
                            ExecutionOrder.Add(DP1)
                            DP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1
                        End If
                        If DP2 IsNot Nothing Then
                            ExecutionOrder.Add(DP2)
                            DP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT2
                        End If
                        If DP3 IsNot Nothing Then
                            ExecutionOrder.Add(DP3)
                            DP3.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_TNG_PT
                        End If

                    ' PPP2 gets the PT2 pre-probing role even when the constructor found it under
                    ' MID_PT; DP3 and DP4 obey their Skip flags, while DP5 is added whenever
                    ' present.
                    Case "VWBP", "TELRILIN_BP"
                        ' VWBP - U-Träger
                        arrRunoutSurface = {"TELRILIN_PRE_PROBING_PT1", "TELRILIN_PRE_PROBING_MID_PT", "TELRILIN_FORM_PT1", "TELRILIN_MID_PT", "TELRILIN_TNG_PT", "TELRILIN_MID_TNG_PT", "TELRILIN_EDGE_MID_PT"}
                        arrRunoutEdge = {"TELRILIN_PRE_PROBING_PT1", "TELRILIN_MID_PT", "TELRILIN_FORM_PT1", "TELRILIN_EDGE_MID_PT"}
                        If PPP1 IsNot Nothing Then
                            ExecutionOrder.Add(PPP1)
                            PPP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT1
                            PPP1.ID = Create_IDFromTempPoint(PPP1.ID, DP1.ID, "_01")
                        End If
                        If PPP2 IsNot Nothing Then
                            ExecutionOrder.Add(PPP2)
                            PPP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT2
                            PPP2.ID = Create_IDFromTempPoint(PPP2.ID, DP2.ID, "_01")
                        End If
                        If DP1 IsNot Nothing Then
                            ExecutionOrder.Add(DP1)
                            DP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1
                        End If
                        If DP2 IsNot Nothing Then
                            ExecutionOrder.Add(DP2)
                            DP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_MID_PT
                        End If
                        If DP3 IsNot Nothing Then
                            If DP3.Skip = False Then
                                ExecutionOrder.Add(DP3)
                                DP3.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_TNG_PT
                            End If
                        End If

                        If DP4 IsNot Nothing Then
                            If DP4.Skip = False Then
                                ExecutionOrder.Add(DP4)
                                DP4.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_MID_TNG_PT
                            End If
                        End If

                        If DP5 IsNot Nothing Then
                            ExecutionOrder.Add(DP5)
                            DP5.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_EDGE_MID_PT
                        End If

                    ' Only the toolkit name is matched for this type; DP3, when present and not
                    ' skipped, takes the corner role.
                    Case "VWBD"
                        'VWBD
                        arrRunoutSurface = {"TELRILIN_PRE_PROBING_PT1", "TELRILIN_PRE_PROBING_PT2", "TELRILIN_FORM_PT1", "TELRILIN_FORM_PT2", "TELRILIN_CORNER_PT"}
                        arrRunoutEdge = {"TELRILIN_PRE_PROBING_PT1", "TELRILIN_PRE_PROBING_PT2", "TELRILIN_FORM_PT1", "TELRILIN_FORM_PT2", "TELRILIN_CORNER_PT"}
                        If PPP1 IsNot Nothing Then
                            ExecutionOrder.Add(PPP1)
                            PPP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT1
                            PPP1.ID = Create_IDFromTempPoint(PPP1.ID, DP1.ID, "_01")
                        End If
                        If PPP2 IsNot Nothing Then
                            ExecutionOrder.Add(PPP2)
                            PPP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_PRE_PROBING_PT2
                            PPP2.ID = Create_IDFromTempPoint(PPP2.ID, DP2.ID, "_01")
                        End If
                        If DP1 IsNot Nothing Then
                            ExecutionOrder.Add(DP1)
                            DP1.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT1
                        End If
                        If DP2 IsNot Nothing Then
                            ExecutionOrder.Add(DP2)
                            DP2.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_FORM_PT2
                        End If
                        If DP3 IsNot Nothing AndAlso DP3.Skip = False Then
                            ExecutionOrder.Add(DP3)
                            DP3.RoleName = ClsVWFeature.ENUM_ROLE.TELRILIN_CORNER_PT
                        End If

                    ' Unknown types only show a message; ExecutionOrder stays empty.
                    Case Else
                        MessageBox.Show("Not yet supported:" & sTKFeatureType & vbCrLf & vbCrLf & "CreateList_FeatureInExecutionOrder()", "VWContourPoint", MessageBoxButton.OK, MessageBoxImage.Warning)
                End Select

            Catch ex As Exception
                MessageBox.Show(ex.Message, "VWContourPoint - CreateList_FeatureInExecutionOrder()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Does a full read of cmd, then returns the first T1, T2 or T3 text containing "RPS_" in
        ''' any letter case, checking DP1, then DP2, then DP3, DP4 and DP5 where present; Exit Try
        ''' stops at the first hit. An empty string means no match or a failure, and DP1 and DP2
        ''' must exist, since a missing one ends in the warning box.
        ''' </summary>
        Public Function ReadTheRPSComment(cmd As PCDLRN.Command) As String
            Dim sMethode As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", NameOf(VWContourPoint), NameOf(ReadTheRPSComment))
            Dim sRPSComment As String = String.Empty
            Try
                'VWBF cmd: TELRILIN_BF: TELRILIN_TNG_PT
                'VWBK cmd: TELRILIN_BK: TELRILIN_FORM_PT1
                'VWBP cmd: TELRILIN_BP: TELRILIN_PRE_PROBING_PT1
                Read_VWContourPoint_FromCommand(cmd, False)

                Dim dpf = DP1 'must be like this because of T1<>Nothing
                If Not String.IsNullOrEmpty(dpf.T1) AndAlso
                    dpf.T1.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                    sRPSComment = dpf.T1
                    Exit Try
                ElseIf Not String.IsNullOrEmpty(dpf.T2) AndAlso
                    dpf.T2.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                    sRPSComment = dpf.T2
                    Exit Try
                ElseIf Not String.IsNullOrEmpty(dpf.T3) AndAlso
                    dpf.T3.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                    sRPSComment = dpf.T3
                    Exit Try
                End If

                'RPS process is scanned in DP2 also.
                Dim dp2f = DP2
                If Not String.IsNullOrEmpty(dp2f.T1) AndAlso
                    dp2f.T1.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                    sRPSComment = dp2f.T1
                    Exit Try
                ElseIf Not String.IsNullOrEmpty(dp2f.T2) AndAlso
                    dp2f.T2.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                    sRPSComment = dp2f.T2
                    Exit Try
                ElseIf Not String.IsNullOrEmpty(dp2f.T3) AndAlso
                    dp2f.T3.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                    sRPSComment = dp2f.T3
                    Exit Try
                End If

                'VWBP cmd: TELRILIN_BP: TELRILIN_TNG_PT
                Dim dp3f = DP3
                If dp3f IsNot Nothing Then
                    If Not String.IsNullOrEmpty(dp3f.T1) AndAlso
                        dp3f.T1.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                        sRPSComment = dp3f.T1
                        Exit Try
                    ElseIf Not String.IsNullOrEmpty(dp3f.T2) AndAlso
                        dp3f.T2.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                        sRPSComment = dp3f.T2
                        Exit Try
                    ElseIf Not String.IsNullOrEmpty(dp3f.T3) AndAlso
                        dp3f.T3.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                        sRPSComment = dp3f.T3
                        Exit Try
                    End If
                End If

                'VWBP cmd: TELRILIN_BP: TELRILIN_TNG_PT
                Dim dp4f = DP4
                If dp4f IsNot Nothing Then
                    If Not String.IsNullOrEmpty(dp4f.T1) AndAlso
                        dp4f.T1.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                        sRPSComment = dp4f.T1
                        Exit Try
                    ElseIf Not String.IsNullOrEmpty(dp4f.T2) AndAlso
                        dp4f.T2.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                        sRPSComment = dp4f.T2
                        Exit Try
                    ElseIf Not String.IsNullOrEmpty(dp4f.T3) AndAlso
                        dp4f.T3.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                        sRPSComment = dp4f.T3
                        Exit Try
                    End If
                End If

                Dim dp5f = DP5
                If dp5f IsNot Nothing Then
                    If Not String.IsNullOrEmpty(dp5f.T1) AndAlso
                        dp5f.T1.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                        sRPSComment = dp5f.T1
                        Exit Try
                    ElseIf Not String.IsNullOrEmpty(dp5f.T2) AndAlso
                        dp5f.T2.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                        sRPSComment = dp5f.T2
                        Exit Try
                    ElseIf Not String.IsNullOrEmpty(dp5f.T3) AndAlso
                        dp5f.T3.Contains("RPS_", StringComparison.OrdinalIgnoreCase) Then
                        sRPSComment = dp5f.T3
                        Exit Try
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, sMethode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return sRPSComment
        End Function
        ''' <summary>
        ''' Sets OPR even when it is Nothing. Only a TELRILIN_MEASURE_REF parameter in the OPR's MST sets
        ''' the reference, always as a single reference; otherwise RMeas is left as it was.
        ''' </summary>
        Private Function Read_RMEASFromOPR(ByRef OPR As CSV_OPR) As Boolean
            Dim bRet As Boolean = False
            Dim RMEASParamPair As oParamPair
            Try
                Me.OPR = OPR
                If OPR IsNot Nothing Then
                    If OPR.CSVFeature IsNot Nothing Then
                        If OPR.CSVFeature.MST IsNot Nothing Then
                            ' Only the TELRILIN_MEASURE_REF pair is used, the same role
                            ' Convert_ToCSV_OPR writes on export, so an exported and re-imported
                            ' OPR restores RMeas as a single reference.
                            RMEASParamPair = OPR.CSVFeature.MST.FindParamPairByRolename("TELRILIN_MEASURE_REF")
                            If RMEASParamPair IsNot Nothing Then
                                RMeas.Type = oRMEAS.RMEAS_TYPE.RMEAS_SINGLE
                                RMeas.ID = RMEASParamPair.ParamValue
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "VWContourPoint - Read_RMEASFromOPR()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return bRet
        End Function
        ''' <summary>
        ''' Builds a temporary contour point through the constructor that clears the shared list,
        ''' runs a full read so the logging setters refill it, and returns it. The returned list is
        ''' the shared object itself, so the next construction through that constructor empties what
        ''' the caller holds; a caller that keeps it must copy it.
        ''' </summary>
        Public Shared Function GetStringListOfProperties(cmd As PCDLRN.Command) As List(Of String)
            Dim sRet As New List(Of String)
            Try
                Dim oneVWContourPoint As VWContourPoint = Nothing
                oneVWContourPoint = New VWContourPoint(String.Empty, Nothing)
                Dim bRet = oneVWContourPoint.Read_VWContourPoint_FromCommand(cmd, False)
                If bRet = True Then
                    sRet = _PropertiesStringList
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOf(GetStringListOfProperties), MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
            Return sRet
        End Function
        ''' <summary>
        ''' Prints every non-indexed public property of o to the console, indented two spaces per
        ''' level, so level 2 gives four spaces. Values whose property type comes from this assembly
        ''' print as &lt;object&gt; and are walked one level deeper; o must not be Nothing, and a
        ''' getter that throws stops the walk with that exception.
        ''' </summary>
        Public Shared Sub RecurseProperties(o As Object, level As Integer)
            Dim t As Type = o.GetType()
            Dim props As Reflection.PropertyInfo() = t.GetProperties()
            For Each p In props
                ' Don.t bother with indexed properties.
                If p.GetIndexParameters().Length > 0 Then Continue For
                Console.Write(New String(" "c, 2 * level))
                Console.Write(p.Name)
                Console.Write(" = ")
                Dim value = p.GetValue(o, Nothing)
                If value Is Nothing Then
                    Console.WriteLine("<null>")
                ElseIf IsMyOwnType(p.PropertyType) Then
                    Console.WriteLine("<object>")
                    RecurseProperties(value, level + 1)
                Else
                    Console.WriteLine(value.ToString())
                End If
            Next p
        End Sub
        ''' <summary>
        ''' GetExecutingAssembly returns the assembly holding this method, so only types declared
        ''' alongside this class count.
        ''' </summary>
        Public Shared Function IsMyOwnType(t As Type) As Boolean
            ' Determine whether the type appears in this assembly.
            Return t.Assembly Is Reflection.Assembly.GetExecutingAssembly()
        End Function
        ''' <summary>
        ''' Writes one contour point as CSV rows. The element type is characters 2 and 3 of the type
        ''' string, so "VWBA" gives "BA", and a string shorter than four characters throws. Helper
        ''' points are written first with no extra strings, then one carrier point with the MST
        ''' line, built from distance fields of an object created from VWCP, and the OPR line
        ''' listing role/ID pairs. iMST rises by one per contour point and iTG is passed through by
        ''' reference.
        ''' </summary>
        Public Shared Function Write_ToCSVFile(ByRef locCSVWriter As IO.StreamWriter,
                                               TELRILIN_DefaultParams As oAllDefaults_TELRILIN,
                                               VWCP As VWContourPoint,
                                               ByRef iTG As Integer,
                                               ByRef iMST As Integer,
                                               CSVSettings As oCSVSettings) As Boolean
            Dim bRet As Boolean = False
            Try
                Const sMST = "MST,MST"
                Dim strELEMENTENTYPE As String = VWCP.MP.Substring(2, 2)

                Dim iComma As Integer = 0
                Dim sRMEAS As String = String.Empty
                Select Case strELEMENTENTYPE
                    Case "BA"
                        Dim VWBA As New BA(VWCP)
                        ' DP2, PPP1 and PPP2 go out before DP1, which carries the strategy and
                        ' operation lines.
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP2, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.PPP1, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.PPP2, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)

                        If VWCP.RMeas IsNot Nothing Then
                            If Not String.IsNullOrEmpty(VWCP.RMeas.IDExport) Then
                                sRMEAS = ",TELRILIN_MEASURE_REF," & VWCP.RMeas.IDExport
                                iComma = 11
                            Else
                                iComma = 9
                            End If
                        Else
                            iComma = 9
                        End If
                        ' iComma counts the fields after it: the strategy name plus each
                        ' name/value pair. For BA that is "TELRILIN_BA" plus 8 values, giving 9, and 11
                        ' with the TELRILIN_MEASURE_REF pair.
                        Dim sMST_String As String = sMST & CStr(iMST) & "," & CStr(iComma) & ",TELRILIN_BA" _
                            & ",TELRILIN_DIST_FORM_PT1," & VWBA.TELRILIN_DIST_FORM_PT1 _
                            & ",TELRILIN_DIST_PRE_PROBING_PT1," & VWBA.TELRILIN_DIST_PRE_PROBING_PT1 _
                            & ",TELRILIN_DIST_FORM_PT2," & VWBA.TELRILIN_DIST_FORM_PT2 _
                            & ",TELRILIN_DIST_PRE_PROBING_PT2," & VWBA.TELRILIN_DIST_PRE_PROBING_PT2 & sRMEAS

                        ' The number after TELRILIN_EDGE is the count of role/ID pairs that follow,
                        ' here 4.
                        Dim sOPR_String As String = "OPR," & VWCP.ID & ",TELRILIN_EDGE,4" _
                            & ",TELRILIN_FORM_PT1," & VWCP.DP1.ID _
                            & ",TELRILIN_FORM_PT2," & VWCP.DP2.ID _
                            & ",TELRILIN_PRE_PROBING_PT1," & VWCP.PPP1.ID _
                            & ",TELRILIN_PRE_PROBING_PT2," & VWCP.PPP2.ID

                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP1, TELRILIN_DefaultParams, iTG, CSVSettings, sMST_String, sOPR_String)
                        iMST += 1

                    ' DP1 goes out first and DP2 is the carrier, because DP2 holds FORM_PT1 in
                    ' this type; the OPR line lists DP2 as FORM_PT1 and DP1 as TNG_PT.
                    Case "BF"
                        Dim VWBF As New BF(VWCP)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP1, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        If VWCP.RMeas IsNot Nothing Then
                            If Not String.IsNullOrEmpty(VWCP.RMeas.IDExport) Then
                                sRMEAS = ",TELRILIN_MEASURE_REF," & VWCP.RMeas.IDExport
                                ' BF counts "TELRILIN_BF" plus 4 values, giving 5, or 7 with the
                                ' measure reference.
                                iComma = 7
                            Else
                                iComma = 5
                            End If
                        Else
                            iComma = 5
                        End If

                        Dim sMST_String As String = sMST & CStr(iMST) & "," & CStr(iComma) & ",TELRILIN_BF"
                        sMST_String &= ",TELRILIN_DIST_FORM_PT1," & VWBF.TELRILIN_DIST_FORM_PT1
                        sMST_String &= ",TELRILIN_DIST_PRE_PROBING_PT1," & VWBF.TELRILIN_DIST_PRE_PROBING_PT1
                        sMST_String &= sRMEAS
                        Dim sOPR_String As String = "OPR," & VWCP.ID & ",TELRILIN_EDGE,2"
                        sOPR_String &= ",TELRILIN_FORM_PT1," & VWCP.DP2.ID
                        sOPR_String &= ",TELRILIN_TNG_PT," & VWCP.DP1.ID
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP2, TELRILIN_DefaultParams, iTG, CSVSettings, sMST_String, sOPR_String)
                        iMST += 1

                    Case "BH"
                        Dim VWBH As New BH(VWCP)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP2, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        ' DP3DPs counts role/ID pairs in the OPR line: FORM_PT1, PRE_PROBING_PT1
                        ' and MID_PT give 3, plus one each for an unskipped DP3 and DP4, so 3 to
                        ' 5. DP3 and DP4 must exist, since their Skip flags are read without a
                        ' check.
                        Dim DP3DPs As Integer = 3
                        If VWCP.DP3.Skip = False Then
                            DP3DPs += 1
                            ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP3, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        End If
                        If VWCP.DP4.Skip = False Then
                            DP3DPs += 1
                            ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP4, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        End If

                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.PPP1, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        If VWCP.RMeas IsNot Nothing Then
                            If Not String.IsNullOrEmpty(VWCP.RMeas.IDExport) Then
                                sRMEAS = ",TELRILIN_MEASURE_REF," & VWCP.RMeas.IDExport
                                ' BH counts TELRILIN_BH plus 4 values, giving 5, or 7 with the
                                ' reference pair.
                                iComma = 7
                            Else
                                iComma = 5
                            End If
                        Else
                            iComma = 5
                        End If
                        Dim sMST_String As String = sMST & CStr(iMST) & "," & CStr(iComma) & ",TELRILIN_BH"
                        sMST_String &= ",TELRILIN_DIST_FORM_PT1," & VWBH.TELRILIN_DIST_FORM_PT1
                        sMST_String &= ",TELRILIN_DIST_PRE_PROBING_PT1," & VWBH.TELRILIN_DIST_PRE_PROBING_PT1
                        sMST_String &= sRMEAS
                        Dim sOPR_String As String = "OPR," & VWCP.ID & ",TELRILIN_EDGE"
                        sOPR_String &= "," & CStr(DP3DPs)
                        sOPR_String &= ",TELRILIN_FORM_PT1," & VWCP.DP1.ID
                        sOPR_String &= ",TELRILIN_PRE_PROBING_PT1," & VWCP.PPP1.ID
                        sOPR_String &= ",TELRILIN_MID_PT," & VWCP.DP2.ID
                        If VWCP.DP3.Skip = False Then
                            sOPR_String &= ",TELRILIN_TNG_PT," & VWCP.DP3.ID
                        End If
                        If VWCP.DP4.Skip = False Then
                            sOPR_String &= ",TELRILIN_MID_TNG_PT," & VWCP.DP4.ID
                        End If
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP1, TELRILIN_DefaultParams, iTG, CSVSettings, sMST_String, sOPR_String)
                        iMST += 1

                    Case "BK"
                        Dim VWBK As New BK(VWCP)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP2, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.PPP1, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        If VWCP.RMeas IsNot Nothing Then
                            If Not String.IsNullOrEmpty(VWCP.RMeas.IDExport) Then
                                sRMEAS = ",TELRILIN_MEASURE_REF," & VWCP.RMeas.IDExport
                                ' BK counts "TELRILIN_BK" plus 6 values, giving 7, or 9 with the
                                ' measure reference.
                                iComma = 9
                            Else
                                iComma = 7
                            End If
                        Else
                            iComma = 7
                        End If
                        Dim sMST_String As String = sMST & CStr(iMST) & "," & CStr(iComma) & ",TELRILIN_BK"
                        sMST_String &= ",TELRILIN_DIST_FORM_PT_BK," & VWBK.TELRILIN_DIST_FORM_PT_BK
                        sMST_String &= ",TELRILIN_DIST_PRE_PROBING_PT_BK," & VWBK.TELRILIN_DIST_PRE_PROBING_PT_BK
                        sMST_String &= ",TELRILIN_OFFSET_PROBING_PT," & VWBK.TELRILIN_OFFSET_PROBING_PT
                        sMST_String &= sRMEAS
                        ' The OPR line has 3 pairs, FORM_PT1, PRE_PROBING_PT1 and CUT_PT; PPP2
                        ' appears neither among the rows nor in the pairs.
                        Dim sOPR_String As String = "OPR," & VWCP.ID & ",TELRILIN_EDGE,3"
                        sOPR_String &= ",TELRILIN_FORM_PT1," & VWCP.DP1.ID
                        sOPR_String &= ",TELRILIN_PRE_PROBING_PT1," & VWCP.PPP1.ID
                        sOPR_String &= ",TELRILIN_CUT_PT," & VWCP.DP2.ID
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP1, TELRILIN_DefaultParams, iTG, CSVSettings, sMST_String, sOPR_String)
                        iMST += 1

                    Case "BM"
                        Dim VWBM As New BA(VWCP)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP2, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP3, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.PPP1, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.PPP2, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)

                        If VWCP.RMeas IsNot Nothing Then
                            If Not String.IsNullOrEmpty(VWCP.RMeas.IDExport) Then
                                sRMEAS = ",TELRILIN_MEASURE_REF," & VWCP.RMeas.IDExport
                                iComma = 11
                            Else
                                iComma = 9
                            End If
                        Else
                            iComma = 9
                        End If

                        Dim sMST_String As String = sMST & CStr(iMST) & "," & CStr(iComma) & ",TELRILIN_BM" _
                            & ",TELRILIN_DIST_FORM_PT1," & VWBM.TELRILIN_DIST_FORM_PT1 _
                            & ",TELRILIN_DIST_PRE_PROBING_PT1," & VWBM.TELRILIN_DIST_PRE_PROBING_PT1 _
                            & ",TELRILIN_DIST_FORM_PT2," & VWBM.TELRILIN_DIST_FORM_PT2 _
                            & ",TELRILIN_DIST_PRE_PROBING_PT2," & VWBM.TELRILIN_DIST_PRE_PROBING_PT2 & sRMEAS

                        Dim sOPR_String As String = "OPR," & VWCP.ID & ",TELRILIN_EDGE,5" _
                            & ",TELRILIN_FORM_PT1," & VWCP.DP1.ID _
                            & ",TELRILIN_FORM_PT2," & VWCP.DP2.ID _
                            & ",TELRILIN_PRE_PROBING_PT1," & VWCP.PPP1.ID _
                            & ",TELRILIN_PRE_PROBING_PT2," & VWCP.PPP2.ID _
                            & ",TELRILIN_TNG_PT," & VWCP.DP3.ID

                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP1, TELRILIN_DefaultParams, iTG, CSVSettings, sMST_String, sOPR_String)
                        iMST += 1

                    Case "BN"
                        ' Distances again come through the BA type; the OPR line names all 7
                        ' slots, so DP3, DP4 and DP5 must all exist, and DP5 may be the corner
                        ' plane CreateList_FeatureInExecutionOrder built from DP4.
                        Dim VWBN As New BA(VWCP)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP2, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing) 'FORM_PT2
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP3, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing) 'TNG_PT
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP4, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing) 'CORNER_TNG_PT
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.PPP1, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.PPP2, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP5, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing) 'CORNER_PLN

                        If VWCP.RMeas IsNot Nothing Then
                            If Not String.IsNullOrEmpty(VWCP.RMeas.IDExport) Then
                                sRMEAS = ",TELRILIN_MEASURE_REF," & VWCP.RMeas.IDExport
                                iComma = 11
                            Else
                                iComma = 9
                            End If
                        Else
                            iComma = 9
                        End If

                        Dim sMST_String As String = sMST & CStr(iMST) & "," & CStr(iComma) & ",TELRILIN_BN" _
                            & ",TELRILIN_DIST_FORM_PT1," & VWBN.TELRILIN_DIST_FORM_PT1 _
                            & ",TELRILIN_DIST_PRE_PROBING_PT1," & VWBN.TELRILIN_DIST_PRE_PROBING_PT1 _
                            & ",TELRILIN_DIST_FORM_PT2," & VWBN.TELRILIN_DIST_FORM_PT2 _
                            & ",TELRILIN_DIST_PRE_PROBING_PT2," & VWBN.TELRILIN_DIST_PRE_PROBING_PT2 & sRMEAS

                        Dim sOPR_String As String = "OPR," & VWCP.ID & ",TELRILIN_EDGE,7" _
                            & ",TELRILIN_FORM_PT1," & VWCP.DP1.ID _
                            & ",TELRILIN_FORM_PT2," & VWCP.DP2.ID _
                            & ",TELRILIN_PRE_PROBING_PT1," & VWCP.PPP1.ID _
                            & ",TELRILIN_PRE_PROBING_PT2," & VWCP.PPP2.ID _
                            & ",TELRILIN_TNG_PT," & VWCP.DP3.ID _
                            & ",TELRILIN_CORNER_TNG_PT," & VWCP.DP4.ID _
                            & ",TELRILIN_CORNER_PLN," & VWCP.DP5.ID

                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP1, TELRILIN_DefaultParams, iTG, CSVSettings, sMST_String, sOPR_String)
                        iMST += 1

                    Case "BP"
                        ' Distances come through the BH type and only the PT1 pair is written; the
                        ' pair count starts at 4, adding EDGE_MID_PT from DP5, plus unskipped DP3
                        ' and DP4, so 4 to 6, and PPP2 is not written.
                        Dim VWBP As New BH(VWCP)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP2, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        Dim DP3DPs As Integer = 4
                        If VWCP.DP3.Skip = False Then
                            DP3DPs += 1
                            ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP3, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        End If
                        If VWCP.DP4.Skip = False Then
                            DP3DPs += 1
                            ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP4, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        End If
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP5, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.PPP1, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)

                        If VWCP.RMeas IsNot Nothing Then
                            If Not String.IsNullOrEmpty(VWCP.RMeas.IDExport) Then
                                sRMEAS = ",TELRILIN_MEASURE_REF," & VWCP.RMeas.IDExport
                                iComma = 7
                            Else
                                iComma = 5
                            End If
                        Else
                            iComma = 5
                        End If
                        Dim sMST_String As String = sMST & CStr(iMST) & "," & CStr(iComma) & ",TELRILIN_BP"
                        sMST_String &= ",TELRILIN_DIST_FORM_PT1," & VWBP.TELRILIN_DIST_FORM_PT1
                        sMST_String &= ",TELRILIN_DIST_PRE_PROBING_PT1," & VWBP.TELRILIN_DIST_PRE_PROBING_PT1
                        sMST_String &= sRMEAS

                        Dim sOPR_String As String = "OPR," & VWCP.ID & ",TELRILIN_EDGE"
                        sOPR_String &= "," & CStr(DP3DPs)
                        sOPR_String &= ",TELRILIN_FORM_PT1," & VWCP.DP1.ID
                        sOPR_String &= ",TELRILIN_PRE_PROBING_PT1," & VWCP.PPP1.ID
                        sOPR_String &= ",TELRILIN_MID_PT," & VWCP.DP2.ID
                        If VWCP.DP3.Skip = False Then
                            sOPR_String &= ",TELRILIN_TNG_PT," & VWCP.DP3.ID
                        End If
                        If VWCP.DP4.Skip = False Then
                            sOPR_String &= ",TELRILIN_MID_TNG_PT," & VWCP.DP4.ID
                        End If
                        sOPR_String &= ",TELRILIN_EDGE_MID_PT," & VWCP.DP5.ID
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP1, TELRILIN_DefaultParams, iTG, CSVSettings, sMST_String, sOPR_String)
                        iMST += 1

                    Case "BD"
                        ' Built like BM with the BA type, but the fifth OPR pair is DP3 as
                        ' CORNER_PT.
                        Dim VWBD As New BA(VWCP)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP2, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP3, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.PPP1, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)
                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.PPP2, TELRILIN_DefaultParams, iTG, CSVSettings, Nothing, Nothing)

                        If VWCP.RMeas IsNot Nothing Then
                            If Not String.IsNullOrEmpty(VWCP.RMeas.IDExport) Then
                                sRMEAS = ",TELRILIN_MEASURE_REF," & VWCP.RMeas.IDExport
                                iComma = 11
                            Else
                                iComma = 9
                            End If
                        Else
                            iComma = 9
                        End If
                        Dim sMST_String As String = sMST & CStr(iMST) & "," & CStr(iComma) & ",TELRILIN_BD" _
                            & ",TELRILIN_DIST_FORM_PT1," & VWBD.TELRILIN_DIST_FORM_PT1 _
                            & ",TELRILIN_DIST_PRE_PROBING_PT1," & VWBD.TELRILIN_DIST_PRE_PROBING_PT1 _
                            & ",TELRILIN_DIST_FORM_PT2," & VWBD.TELRILIN_DIST_FORM_PT2 _
                            & ",TELRILIN_DIST_PRE_PROBING_PT2," & VWBD.TELRILIN_DIST_PRE_PROBING_PT2 & sRMEAS

                        Dim sOPR_String As String = "OPR," & VWCP.ID & ",TELRILIN_EDGE,5" _
                            & ",TELRILIN_FORM_PT1," & VWCP.DP1.ID _
                            & ",TELRILIN_FORM_PT2," & VWCP.DP2.ID _
                            & ",TELRILIN_PRE_PROBING_PT1," & VWCP.PPP1.ID _
                            & ",TELRILIN_PRE_PROBING_PT2," & VWCP.PPP2.ID _
                            & ",TELRILIN_CORNER_PT," & VWCP.DP3.ID

                        ClsVWFeature.Write_ToCSVFile(locCSVWriter, VWCP.DP1, TELRILIN_DefaultParams, iTG, CSVSettings, sMST_String, sOPR_String)
                        iMST += 1
                    ' Unknown element types throw and the method returns False; rows already
                    ' written for this point stay in the stream.
                    Case Else
                        Throw New Exception("Not yet supported: " & strELEMENTENTYPE)
                End Select
                bRet = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "VWContourPoint - Write_ToCSVFile()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return bRet
        End Function
        Public Shared Function Write_ToCSVFile(ByRef locCSVWriter As IO.StreamWriter,
                                               VWCP As VWContourPoint,
                                               ByRef iTG As Integer,
                                               ByRef iMST As Integer,
                                               CSVSettings As oCSVSettings) As Boolean
            ' Supplies default parameters with IsT1WrittenToTheCSVFile set to True and delegates
            ' to the full overload, returning its result as is; the ByRef counters are advanced by
            ' that overload.
            Dim bRet As Boolean = False
            Try
                Dim TELRILIN_DefaultParams As New oAllDefaults_TELRILIN With {.IsT1WrittenToTheCSVFile = True}

                bRet = Write_ToCSVFile(locCSVWriter, TELRILIN_DefaultParams, VWCP, iTG, iMST, CSVSettings)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "VWContourPoint - Write_ToCSVFile()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return bRet
        End Function

    End Class
End Namespace
