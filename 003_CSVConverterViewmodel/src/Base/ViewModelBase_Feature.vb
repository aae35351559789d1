' Extends the lazy-loading tree node with per-feature status flags and with bookkeeping about
' where the feature sits and whether it could be written, sharing the flag set with the
' feature-status interface. Every member is a plain overridable auto-property, so derived view
' models can add notification or computed values while other code sets the flags directly.
Imports Common.PCDWrapper
Imports CSVConverter.Viewmodel.Interfaces

Namespace Base

    Public Class ViewModelBase_Feature
        Inherits ViewModelBase_TreeView
        Implements IViewModel_FeatureStatus

#Region "Properties"
        ''' <summary>
        ''' These auto-properties raise no PropertyChanged, so a bound view sees a change only if a
        ''' derived override sends the notification.
        ''' </summary>
        Public Overridable Property IsAlreadyPresentInPP As Boolean Implements IViewModel_FeatureStatus.IsAlreadyPresentInPP
        Public Overridable Property IsVectorPointAlreadyPresentInPP As Boolean Implements IViewModel_FeatureStatus.IsVectorPointAlreadyPresentInPP
        Public Overridable Property IsFeatureCouldNotBeWritten As Boolean Implements IViewModel_FeatureStatus.IsFeatureCouldNotBeWritten
        Public Overridable Property IsMarkedForWriteIt As Boolean Implements IViewModel_FeatureStatus.IsMarkedForWriteIt
        Public Overridable Property IsAlreadyPresentPartially As Boolean Implements IViewModel_FeatureStatus.IsAlreadyPresentPartially
        ''' <summary>
        ''' It has no setter and this class never assigns it, so it stays Nothing unless a derived
        ''' class overrides it.
        ''' </summary>
        Public Overridable ReadOnly Property FeatureOrOperation As Global.Common.ProcessINSFile.ProcessINSFile.ICSVFeature
        ''' <summary>
        ''' Being nullable lets Nothing, meaning no index, be told apart from index zero.
        ''' </summary>
        Public Overridable Property IndexInPP As Integer?

        Public Overridable Property FileInfoPP As IO.FileInfo
        Public Overridable Property ID As String
        Public Overridable Property UidPCDCmd As ClsUID


        Public Overridable Property ReasonWhyFeatureCouldNotBeWritten As String

#End Region

#Region "Ctor"
        ''' <summary>
        ''' Only derived view models can create instances; they pass the tree parent and whether to
        ''' start with a placeholder child.
        ''' </summary>
        Protected Sub New(_parent As ViewModelBase_TreeView, _lazyLoadChildren As Boolean)
            MyBase.New(_parent, _lazyLoadChildren)
        End Sub
#End Region

    End Class

End Namespace
