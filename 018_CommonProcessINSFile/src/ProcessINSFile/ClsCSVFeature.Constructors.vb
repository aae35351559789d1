' Builds and initialises CSV feature records and exposes a few extra properties for them. A
' feature can be created in four ways: from its owning collection plus the CSV file it came from,
' from the collection alone, as a copy of another feature, or from a command wrapper. The
' collection passed in becomes Parent, which supplies CSVSettings at construction and IPDDefaults
' on every read. Each constructor catches any exception and shows it in a message box instead of
' rethrowing, so the caller always gets an instance, possibly only partly filled.
Option Explicit On
Option Strict Off

Imports System.Xml.Serialization
Imports Common.PCDWrapper
Imports Common.Math.SOLLETIX
Imports Common.BasisKlassen
Imports IppDMSServiceLibraryNS.IppDMSwh
Imports PCDLRN
Imports Common.SerializableCommentClasses
Imports Common.ProcessIPDFile.ProcessIPDFile

Namespace ProcessINSFile
Partial Public Class ClsCSVFeature
    Implements ICloneable, ComponentModel.INotifyPropertyChanged, ICSVFeature

#Region "New methods"

    ''' <summary>
    ''' Assigns Parent, then the short and full file names, then the settings. If CSVFeatures or _FI
    ''' is Nothing, the resulting exception is shown and the fields already assigned stay set.
    ''' </summary>
    Public Sub New(ByVal CSVFeatures As ClsCSVFeatures, ByVal _FI As System.IO.FileInfo)
        Try
            Me.Parent = CSVFeatures ' erstmal zuweisen, wird nachher evtl. überschrieben, hier brauchen wir den DefinitionShapeFirstFeatureName
            Me.CSVFileName = _FI.Name
            Me.CSVFullFileName = _FI.FullName
            ' Settings are read from the collection once, here, rather than looked up through
            ' Parent on each use.
            Me.CSVSettings = CSVFeatures.CSVSettings

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, "Sub New()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
        End Try
    End Sub

    Public Sub New(ByVal CSVFeatures As ClsCSVFeatures)
        Try
            Me.Parent = CSVFeatures ' erstmal zuweisen, wird nachher evtl. überschrieben, hier brauchen wir den DefinitionShapeFirstFeatureName
            Me.CSVSettings = CSVFeatures.CSVSettings

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, "Sub New()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Copies every listed member from the source feature. Only TorlaRiaIDAttributes, MST, TG and
    ''' TXT go through a cloning call. All other members are assigned directly, so any
    ''' reference-type values among them, such as Parent, Cmds or ImportDictionary, end up shared by
    ''' source and copy.
    ''' </summary>
    Public Sub New(ByVal CSVFeature As ClsCSVFeature)
        Try

            ' When the source has no TorlaRiaIDAttributes, the copy keeps its default instead of
            ' receiving a Nothing clone.
            If CSVFeature.TorlaRiaIDAttributes IsNot Nothing Then
                TorlaRiaIDAttributes = CType(CSVFeature.TorlaRiaIDAttributes.Clone, oTorlaRiaIDAttributes)
            End If

            With CSVFeature
                ArmAssignment = .ArmAssignment
                AutoMoveDistance = .AutoMoveDistance
                AutoMoveType = .AutoMoveType
                Attr1 = .Attr1
                CSVFeatureName = .CSVFeatureName
                CSVFeatureType = .CSVFeatureType
                CSVFileName = .CSVFileName
                CSVFullFileName = .CSVFullFileName
                CSVInputLine = .CSVInputLine
                DirectionOfCheck = .DirectionOfCheck
                FlangeHeight = .FlangeHeight
                FlangeRadius = .FlangeRadius
                I = .I
                I1 = .I1
                I2 = .I2
                IndexInCSVFile = .IndexInCSVFile
                IsMarkedForFlipVector = .IsMarkedForFlipVector
                IsMarkedForMirrorButExistsAlreadyInCSVList = .IsMarkedForMirrorButExistsAlreadyInCSVList
                IsMarkedForWriteIt = .IsMarkedForWriteIt
                IsMeasuredAsFeatureInsideAContourPoint = .IsMeasuredAsFeatureInsideAContourPoint
                IsMirroredAlready = .IsMirroredAlready
                IsPresentInCSVMoreThanOnce = .IsPresentInCSVMoreThanOnce
                IsSetMember = .IsSetMember
                IsWrittenAs = .IsWrittenAs
                IsSymmetriepunktFeature = .IsSymmetriepunktFeature
                IsVectorPointAlreadyPresentInPP = .IsVectorPointAlreadyPresentInPP
                IsWrittenAlready = .IsWrittenAlready
                J = .J
                J1 = .J1
                J2 = .J2
                K = .K
                K1 = .K1
                K2 = .K2
                Layer = .Layer
                LineNumberInCSVFile = .LineNumberInCSVFile
                LineNumberInPP = .LineNumberInPP
                MeasuringTask = .MeasuringTask
                Me.MissingReferenceFeatures = .MissingReferenceFeatures
                ' Unlike the TG and TXT cloners, the MST cloner also receives the new instance
                ' along with the source value.
                MST = ADObjectCloner.CloneMST(.MST, Me)
                MSTName = .MSTName
                NewCSVFeatureName = .NewCSVFeatureName
                Me.Normteil = .Normteil
                Orient = .Orient
                ' The copy refers to the same owning collection as the source, so settings and
                ' IPDDefaults resolve identically for both.
                Parent = .Parent
                PCDFeatureFeatureType = .PCDFeatureFeatureType
                PCDFeatureBitmapSourceUri = .PCDFeatureBitmapSourceUri
                PCDFeatureTypePicture = .PCDFeatureTypePicture
                Rad = .Rad
                TG = ADObjectCloner.CloneTG(.TG)
                Thick = .Thick
                OutputFlags = .OutputFlags
                TOL = .TOL
                TOLName = .TOLName
                TXT = ADObjectCloner.CloneTXT(.TXT)
                TXTName = .TXTName
                IUnflipped = .IUnflipped
                JUnflipped = .JUnflipped
                KUnflipped = .KUnflipped
                I1Unflipped = .I1Unflipped
                J1Unflipped = .J1Unflipped
                K1Unflipped = .K1Unflipped
                I2Unflipped = .I2Unflipped
                J2Unflipped = .J2Unflipped
                K2Unflipped = .K2Unflipped
                Var1 = .Var1
                Var2 = .Var2
                X = .X
                Y = .Y
                Z = .Z
                EnumVWMP = .EnumVWMP
                PCDFeatureFeatureType = .PCDFeatureFeatureType
                PCDFeatureTypePicture = .PCDFeatureTypePicture
                PCDFeatureBitmapSourceUri = .PCDFeatureBitmapSourceUri
                ImportDictionary = .ImportDictionary
                IsMarkedForFlipVector = .IsMarkedForFlipVector
                ParentCSV_SET = .ParentCSV_SET
                LayerValviviaExtensions = .LayerValviviaExtensions
                Cmds = .Cmds
                RoleName = .RoleName
            End With
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, "Sub New()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Sets only the ID and a new empty MST. Every other member keeps its default until assigned
    ''' elsewhere. The msg string is used as the caption of the error box.
    ''' </summary>
    Public Sub New(ByVal wCmd As ClsCommandWrapper)
        Dim msg As String = "NameOf(ClsCSVFeature) - Sub New(wCmd As ClsCommandWrapper)"
        Try
            Me.ID = wCmd.ID
            Me.MST = New oCSV_MST()

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, msg, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
        End Try
    End Sub

#End Region


#Region "Properties"

    Public Property ReferencedFeaturesInPPOrder As List(Of ClsCSVFeature)

    ''' <summary>
    ''' The getter creates a ClsSchreibeNachPCD bound to this feature on first read and returns that
    ''' same instance afterwards. Lazy creation raises no PropertyChanged; only the setter does.
    ''' Setting Nothing makes the next read create a fresh instance.
    ''' </summary>
    Public Property Schreibe() As ClsSchreibeNachPCD
        Get
            If Me._Schreibe Is Nothing Then Me._Schreibe = New ClsSchreibeNachPCD(Me)
            Return Me._Schreibe
        End Get
        Set(ByVal Value As ClsSchreibeNachPCD)
            Me._Schreibe = Value
            OnPropertyChanged("Schreibe")
        End Set
    End Property


    Public Property IndexInMarkedItems As Integer


    Public Property RecentAddedCommandsList As System.Collections.ObjectModel.ObservableCollection(Of ClsCommandWrapper)

    ''' <summary>
    ''' Excluded from XML serialization because it is read live from Parent. With Parent set to
    ''' Nothing, reading it throws a NullReferenceException.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property IPDDefaults As Common.ProcessIPDFile.ProcessIPDFile.IPDDefaults
        Get
            Return Parent.IPDDefaults
        End Get
    End Property

    ''' <summary>
    ''' The copy constructor assigns this directly, so a copied feature uses the same Commands
    ''' object as its source.
    ''' </summary>
    Public Property Cmds As PCDLRN.Commands




    ' Die Cross-Referenz auf das Bezugsmerkmal (immer Punkt-Merkmal)
    ' Nur vorhanden bei Sheet-Metall-CSV-Files
    Public Property Iterat321Alignment As Cls321Alignment



    ''' <summary>
    ''' Cross-Referenz auf ippDmsFeatureEsf, optic, 3D
    ''' </summary>
    Public Property IppDmsFeature As IppDmsFeature = Nothing

#End Region

End Class

End Namespace
