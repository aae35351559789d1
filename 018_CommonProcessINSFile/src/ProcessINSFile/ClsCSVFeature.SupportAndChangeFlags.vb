' Holds the support checks and change-tracking flags of a CSV feature. The read-only properties
' sort the feature by several inputs: its original measuring-strategy name, its CSV feature type,
' its ID and the company in CSVSettings. From these they decide whether the feature is supported,
' needs CAD access, can be an auto feature, can be measured with the Normteil, or is measured in
' Durchzugsrichtung. Most other properties only store a value in a backing field for other code to
' set and read. There are three exceptions: ArmAssignment copies its value into OPR for one
' operation type, and IsMarkedForWriteIt and IsMarkedForFlipVector raise PropertyChanged. The
' IsChangeOn_* booleans and reason lists record which coordinates and vector components of the
' feature were changed, and why.
Option Explicit On
Option Strict Off

Imports System.ComponentModel
Imports Common.CommonEnumerations
Imports Common.ProcessThePPCommands
Imports Common.ProcessIPDFile.Interfaces
Imports PCDLib = PCDLRN

Namespace ProcessINSFile
    Partial Public Class ClsCSVFeature
        Implements ICloneable
        Implements INotifyPropertyChanged
        Implements ICSVFeature
#Region "Checks for Support"
        'Check if Feature is for CAD Access
        Public ReadOnly Property IsCADAccessRequired As Boolean
            Get
                ' Matches on the name from GetOriginalMessStrategyName, not on MST.StrategyName.
                ' Any name outside the fourteen listed gives False. Each listed name also appears
                ' in the strategy list of IsFeatureSupported, so a feature that needs CAD access
                ' can still pass that check.
                Select Case GetOriginalMessStrategyName()
                    Case "TELRILIN_CD", "TELRILIN_CK", "TELRILIN_DI", "TELRILIN_DK", "TELRILIN_EI", "TELRILIN_EK", "TELRILIN_GD", "TELRILIN_GK", "TELRILIN_HD", "TELRILIN_HK", "TELRILIN_II", "TELRILIN_IK", "TELRILIN_IG", "TELRILIN_IH"
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Is Feature a Measured Feature?
        ''' </summary>
        ''' <returns> true if it is a Measured Feature </returns>
        Public ReadOnly Property IsMeasuredFeature As Boolean Implements ICSVFeature.IsMeasuredFeature
            Get
                ' A missing CSVSettings gives False. Only IXVIVAN can report a measured feature, and
                ' every other company gives False.
                If Not CSVSettings Is Nothing Then
                    ' Dispatches on the company stored in the shared settings. A company that
                    ' should report measured features needs its own case here, otherwise it falls
                    ' to Case Else and gets False.
                    Select Case CSVSettings.Firma
                        Case ENUM_COMPANIES.IXVIVAN
                            Return IsIXVIVANMeasuredFeature
                        Case Else
                            Return False
                    End Select
                Else
                    Return False
                End If
            End Get
        End Property
        'Property to store Axis Alignment for Measured Ausendurchmesser
        Private _AlnAxis As Math.MELBERENAlnAxis
        ''' <summary>
        ''' Plain storage with no change notification. Nothing in this file reads the value; it is
        ''' only exposed through ICSVFeature.
        ''' </summary>
        Public Property AlnAxis As Math.MELBERENAlnAxis Implements ICSVFeature.AlnAxis
            Get
                Return _AlnAxis
            End Get
            Set(value As Math.MELBERENAlnAxis)
                _AlnAxis = value
            End Set
        End Property

        'Dieses Property kennzeiht, dass das Feature schon gemirrored wurde, da bei gewissen Features der Messvektor und der Nomminalvektor gleich sind
        Private _IsMirroredAlready As Boolean 'Ist es erforderlich ein Feature in Bezug auf1 zur Meßfläche zu spiegeln
        ''' <summary>
        ''' Plain flag with no change notification. Nothing in this file sets or clears it, so its
        ''' value is whatever the last caller assigned.
        ''' </summary>
        Public Property IsMirroredAlready As Boolean
            Get
                Return _IsMirroredAlready
            End Get
            Set(value As Boolean)
                _IsMirroredAlready = value
            End Set
        End Property

        'Ist Feature in DurchGzugsrichtung gemessen?
        Public ReadOnly Property IsMeasuredInDurchzugsRichtung As Boolean
            Get
                ' All three conditions must hold before the vector comparison is read, and the
                ' Nothing checks guard the member access on Hitpattern and VWLochMessung. Inside
                ' this branch the result equals IsMarkedForFlipVector when the feature vector
                ' equals the Durchzug vector, and is its negation otherwise.
                If Me.Hitpattern IsNot Nothing AndAlso
                    Me.Hitpattern.VWLochMessung IsNot Nothing AndAlso
                    IsVWPlungedHole = True Then
                    ' A Nothing comparison result is handled like False and lands in the Else
                    ' branch. Example: comparison Nothing and flip flag False gives True.
                    ' Comparison True and flip flag False gives False.
                    If Not Me.Hitpattern.VWLochMessung.IsFeatureVektorGleichDurchzugsVektor Is Nothing AndAlso
                        CBool(Me.Hitpattern.VWLochMessung.IsFeatureVektorGleichDurchzugsVektor) = True Then
                        If IsMarkedForFlipVector = True Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        If Me.IsMarkedForFlipVector = True Then
                            Return False
                        Else
                            Return True
                        End If
                    End If
                ElseIf Me.MeasureDepth > 0.0 Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' this is the original assignment of the tool to an shank
        ''' </summary>
        Private _ArmAssignment As PCDLib.ENUM_ARMASSIGNMENT
        ''' <summary>
        ''' The setter does not raise PropertyChanged, so bound views are not told about a new arm
        ''' assignment.
        ''' </summary>
        Public Property ArmAssignment As PCDLib.ENUM_ARMASSIGNMENT Implements ICSVFeature.ArmAssignment
            Get
                Return _ArmAssignment
            End Get
            Set(ByVal value As PCDLib.ENUM_ARMASSIGNMENT)
                _ArmAssignment = value
                ' With no OPR attached, only the feature's own field changes.
                If Me.OPR IsNot Nothing Then
                    ' The feature's own value is always stored first. It is copied to OPR only for
                    ' the TELRILIN_EDGE operation type, and for other types the setter ends here.
                    If String.Equals("TELRILIN_EDGE", OPR.OperationType) = False Then Exit Property
                    ' Parsed as (OPR.ArmAssignment = value) = False, so OPR is written only when
                    ' its value differs from the new one.
                    If Me.OPR.ArmAssignment = value = False Then
                        Me.OPR.ArmAssignment = value
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Backing field for LineNumberInPP; it is stored as given, with no range check, so zero or
        ''' negative values are kept.
        ''' </summary>
        Private _LineNumberInPP As Integer 'ist die Linie in der Aufzeichnung

        ''' <summary>
        ''' Zeilennummer in ASCI File
        ''' </summary>
        ''' <returns>Return _LineNumberInPP</returns>
        ''' <remarks> Zeilennummer in ASCI File </remarks>
        Public Property LineNumberInPP As Integer Implements ICSVFeature.LineNumberInPP
            Get
                Return _LineNumberInPP
            End Get
            Set(ByVal value As Integer)
                _LineNumberInPP = value
            End Set
        End Property

        Public ReadOnly Property IsFeatureSupportedAsPCDAutoFeature As Boolean
            Get
                ' Both conditions gate the strategy test. For any other company, or with no MST,
                ' the getter falls through to the final False. Each listed name also appears in
                ' the strategy list of IsFeatureSupported.
                If CSVSettings.Firma = ENUM_COMPANIES.PSA AndAlso MST IsNot Nothing Then
                    Select Case GetOriginalMessStrategyName()
                        'Performed Edge
                        Case "TELRILIN_EG", "TELRILIN_IG", "TELRILIN_DG", "TELRILIN_LE", "TELRILIN_LD", "TELRILIN_CA", "TELRILIN_HA", "TELRILIN_AA"
                            Return True
                        Case Else
                            Return False
                    End Select
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Flag ob Feature unterstützt wird
        ''' </summary>
        Public ReadOnly Property IsFeatureSupported As Boolean
            Get
                ' The checks run in a fixed order. A PLN type decides alone by its ID, then an
                ' attached IppDmsFeature decides by type, and only after that does the company
                ' setting matter. A PLN feature is therefore judged by its ID pattern even when it
                ' has an IppDmsFeature.
                If Me.CSVFeatureType = "PLN" Then
                    If SharedPattern.RegexPattern.IsIDMatchingPattern(Me.ID, SharedPattern.RegexPattern.PatternVW_RefPlane) = True Then
                        Return True
                    End If
                    ' Only an ID that matches PatternVW_RefPlane makes a PLN feature supported;
                    ' the company setting plays no part here.
                    Return False
                ElseIf Me.IppDmsFeature IsNot Nothing Then
                    Return VerifyIf.IsSupportedIppDMS(Me.CSVFeatureType)
                Else
                    ' Each company is routed to its own rule. Companies without a case end in Case
                    ' Else and are reported unsupported.
                    Select Case CSVSettings.Firma
                        Case ENUM_COMPANIES.IXVIVAN
                            Return VerifyIf.IsSupportedFeatureForIXVIVAN(Me.CSVFeatureType)

                        Case ENUM_COMPANIES.Daimler
                            Return VerifyIf.IsSupportedFeatureForDAIMLER(Me.CSVFeatureType)

                        Case ENUM_COMPANIES.LANROMEX
                            Select Case Me.CSVFeatureType
                                ' LANROMEX support is a fixed list kept here instead of in the service
                                ' library.
                                Case "PT", "CIR", "SLT", "BPT"
                                    Return True
                                Case Else
                                    Return False
                            End Select
                        Case ENUM_COMPANIES.GM
                            ' This branch tests PCDFeatureFeatureType, whereas the other company
                            ' branches test CSVFeatureType.
                            Return VerifyIf.IsSupportedFeatureForGM(Me.PCDFeatureFeatureType)
                        Case ENUM_COMPANIES.PSA, ENUM_COMPANIES.Stellantis, ENUM_COMPANIES.VOLVO

                            ' A feature flagged as measured inside a contour point is accepted
                            ' before its strategy or ID is examined.
                            If Me.IsMeasuredAsFeatureInsideAContourPoint Then Return True
                            If Not Me.MST Is Nothing Then
                                ' Uses the same original strategy name as IsCADAccessRequired and
                                ' IsFeatureSupportedAsPCDAutoFeature, so all three agree on which
                                ' name they classify.
                                Dim t As String = GetOriginalMessStrategyName()
                                ' The prefix test accepts every TELRILIN_B strategy, so none of them
                                ' need to appear in the list below.
                                If t.StartsWith("TELRILIN_B") = True Then Return True
                                Select Case t
                                    ' Any strategy that is neither listed here nor starts with
                                    ' TELRILIN_B falls through to the ID pattern check below.
                                    Case "TELRILIN_AA", "TELRILIN_AC", "TELRILIN_CA", "TELRILIN_CB", "TELRILIN_CD", "TELRILIN_DG", "TELRILIN_DH", "TELRILIN_DI", "TELRILIN_EG", "TELRILIN_EH", "TELRILIN_EI", "TELRILIN_GA", "TELRILIN_GB", "TELRILIN_GD", "TELRILIN_IG", "TELRILIN_IH", "TELRILIN_II", "TELRILIN_HA", "TELRILIN_HB", "TELRILIN_HD", "TELRILIN_LA", "TELRILIN_LB", "TELRILIN_LC", "TELRILIN_LD", "TELRILIN_LE", "TELRILIN_LF", "TELRILIN_LG", "TELRILIN_ZZ", "TELRILIN_CO", "TELRILIN_CK", "TELRILIN_DK", "TELRILIN_EK", "TELRILIN_GK", "TELRILIN_HK", "TELRILIN_IK", "TELRILIN_VC"
                                        Return True
                                End Select
                            End If

                            'For Identforce (.fpp) projects only (not for .pp version)
                            Dim regex As New System.Text.RegularExpressions.Regex("[CDEGHI]K_[01]\d|[B][A-Z]_[01]\d") 'support *K_xx for hole, or B[A-Z]_xx for STEP hole (only if already *K is not supported by CR)
                            ' Count = 1 requires exactly one match anywhere in the ID, not a match
                            ' of the whole string. Example: "P_CK_05" contains "CK_05" once and
                            ' passes. An ID holding both "CK_05" and "BA_12" has two matches and
                            ' fails. "CK_25" fails because the first digit must be 0 or 1.
                            If regex.Matches(Me.ID).Count = 1 Then
                                Return True
                            End If

                            ' Reached when there is no contour-point flag, no accepted strategy
                            ' and no single ID match. This includes every feature with no MST
                            ' whose ID does not match.
                            Return False
                        Case Else
                            Return False
                    End Select

                End If
            End Get
        End Property

        'IsMeasureable with Normteil (Rohteil, NominalCOS, NCS_RTEIL)
        'if yes, it indicates with program we can also use the *.RaG file to measure the NomianlDimenstion for example
        Public ReadOnly Property IsMeasureableWithNormteil As Boolean
            Get
                ' This reads MST.StrategyName directly rather than GetOriginalMessStrategyName, so
                ' it can disagree with the support checks above if those two names differ. A name
                ' that is not listed, or no MST at all, gives False.
                If Not Me.MST Is Nothing Then
                    Select Case Me.MST.StrategyName
                        Case "TELRILIN_LA", "TELRILIN_LB", "TELRILIN_LC", "TELRILIN_LD", "TELRILIN_LE", "TELRILIN_LF", "TELRILIN_LG", "TELRILIN_CA", "TELRILIN_DG", "TELRILIN_EG", "TELRILIN_HA", "TELRILIN_IG", "TELRILIN_CB", "TELRILIN_DH", "TELRILIN_EH", "TELRILIN_HB", "TELRILIN_IH", "TELRILIN_CD", "TELRILIN_DI", "TELRILIN_EI", "TELRILIN_HD", "TELRILIN_II", "TELRILIN_HM"
                            Return True
                        Case Else
                            Return False
                    End Select
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' True if Feature is Measured as Feature
        ''' </summary>
        Private _IsMeasuredAsFeatureInsideAContourPoint As Boolean
        ''' <summary>
        ''' In this file it is read only by IsFeatureSupported, where True accepts the feature early
        ''' in the shared branch for three company settings.
        ''' </summary>
        Public Property IsMeasuredAsFeatureInsideAContourPoint As Boolean
            Get
                Return _IsMeasuredAsFeatureInsideAContourPoint

            End Get
            Set(value As Boolean)
                _IsMeasuredAsFeatureInsideAContourPoint = value
            End Set
        End Property

        Private _IsMarkedForWriteIt As Boolean
        Public Property IsMarkedForWriteIt As Boolean Implements ICSVFeature.IsMarkedForWriteIt
            Get
                Return _IsMarkedForWriteIt
            End Get
            Set(ByVal value As Boolean)
                _IsMarkedForWriteIt = value
                ' The property name is passed as a string literal, so it must be renamed together
                ' with the property, or listeners will watch the wrong name.
                OnPropertyChanged("IsMarkedForWriteIt")
            End Set
        End Property

        'use to store the infrmation if PCDAutoFeature.InvertMc is required
        Private _IsMarkedForFlipVector As Boolean
        ''' <summary>
        ''' IsMeasuredInDurchzugsRichtung reads this flag and uses it to invert its outcome for
        ''' plunged holes, so changing the flag can change that result too.
        ''' </summary>
        Public Property IsMarkedForFlipVector As Boolean Implements ICSVFeature.IsMarkedForFlipVector
            Get
                Return _IsMarkedForFlipVector
            End Get
            Set(value As Boolean)
                _IsMarkedForFlipVector = value
                OnPropertyChanged("IsMarkedForFlipVector")
            End Set
        End Property

        Private _AutoMoveType As ENUM_AUTOMOVE
        ''' <summary>
        ''' Stored without validation or notification; any ENUM_AUTOMOVE value is accepted.
        ''' </summary>
        Public Property AutoMoveType As ENUM_AUTOMOVE
            Get
                Return _AutoMoveType
            End Get
            Set(ByVal value As ENUM_AUTOMOVE)
                _AutoMoveType = value
            End Set
        End Property

        Private _AutoMoveDistance As Double
        ''' <summary>
        ''' Stored as given, with no range or sign check. AutoMoveDistance2 below is stored the same
        ''' way but, unlike this one, is not part of ICSVFeature.
        ''' </summary>
        Public Property AutoMoveDistance As Double Implements ICSVFeature.AutoMoveDistance
            Get
                Return _AutoMoveDistance
            End Get
            Set(value As Double)
                _AutoMoveDistance = value
            End Set
        End Property

        Private _AutoMoveDistance2 As Double
        Public Property AutoMoveDistance2 As Double
            Get
                Return _AutoMoveDistance2
            End Get
            Set(value As Double)
                _AutoMoveDistance2 = value
            End Set
        End Property

        'Indicate if Point is selected as Alignment or Einstellpunkt in PBK File
        'for *.ppa File it is needed to know if you wan to Write It for example, read also IsMarkedForWriteIt
        Private _IsSelectedAsAlignmentOrEinstellpunkt As Boolean
        ''' <summary>
        ''' Not linked to IsMarkedForWriteIt in this code: setting one flag leaves the other
        ''' unchanged.
        ''' </summary>
        Public Property IsSelectedAsAlignmentOrEinstellpunkt As Boolean
            Get
                Return _IsSelectedAsAlignmentOrEinstellpunkt
            End Get
            Set(value As Boolean)
                _IsSelectedAsAlignmentOrEinstellpunkt = value
            End Set
        End Property

        Private _IsChangeFeature As Boolean
        ''' <summary>
        ''' Begins the change-tracking properties. The booleans mark which part of the feature was
        ''' changed, and the reason lists hold text describing those changes. None of these setters
        ''' validates or notifies, and flags and lists are independent, so setting a flag adds no
        ''' reason and adding a reason sets no flag.
        ''' </summary>
        Public Property IsChangeFeature As Boolean
            Get
                Return _IsChangeFeature

            End Get
            Set(value As Boolean)
                _IsChangeFeature = value
            End Set
        End Property

        Private _IsChangeOn_ID As Boolean
        Public Property IsChangeOn_ID As Boolean
            Get
                Return _IsChangeOn_ID
            End Get
            Set(value As Boolean)
                _IsChangeOn_ID = value
            End Set
        End Property

        Private _IsChangeOn_ReferencedPlane As Boolean
        Public Property IsChangeOn_ReferencedPlane As Boolean
            Get
                Return _IsChangeOn_ReferencedPlane
            End Get
            Set(value As Boolean)
                _IsChangeOn_ReferencedPlane = value
            End Set
        End Property

        Private _IsChangeOn_DimensionID As Boolean
        ''' <summary>
        ''' The only change flag in this file that is part of ICSVFeature. The other IsChangeOn_*
        ''' members are reachable only through the class itself.
        ''' </summary>
        Public Property IsChangeOn_DimensionID As Boolean Implements ICSVFeature.IsChangeOn_DimensionID
            Get
                Return _IsChangeOn_DimensionID
            End Get
            Set(value As Boolean)
                _IsChangeOn_DimensionID = value
            End Set
        End Property

        Private _IsChangeOn_ID_Reason As List(Of String)
        ''' <summary>
        ''' The getter returns the stored list itself and creates none on demand. A caller that adds
        ''' to the returned list changes this feature's state directly.
        ''' </summary>
        Public Property IsChangeOn_ID_Reason As List(Of String)
            Get
                Return _IsChangeOn_ID_Reason
            End Get
            Set(value As List(Of String))
                _IsChangeOn_ID_Reason = value
            End Set
        End Property

        Private _IsChangeOn_Normteil As Boolean
        Public Property IsChangeOn_Normteil As Boolean
            Get
                Return _IsChangeOn_Normteil
            End Get
            Set(value As Boolean)
                _IsChangeOn_Normteil = value
            End Set
        End Property

        'property for WOX_PP
        Private _IsChangeOn_X_Reason As List(Of String)
        ''' <summary>
        ''' The X, Y, Z, I, J, K reason lists, and the numbered I1, J1, K1 and I2, J2, K2 sets
        ''' below, follow the same pattern. Each stored reference is returned as it is and is
        ''' replaced whole by the setter, with no copy taken.
        ''' </summary>
        Public Property IsChangeOn_X_Reason As List(Of String)
            Get
                Return _IsChangeOn_X_Reason
            End Get
            Set(value As List(Of String))
                _IsChangeOn_X_Reason = value
            End Set
        End Property
        Private _IsChangeOn_Y_Reason As List(Of String)
        Public Property IsChangeOn_Y_Reason As List(Of String)
            Get
                Return _IsChangeOn_Y_Reason
            End Get
            Set(value As List(Of String))
                _IsChangeOn_Y_Reason = value
            End Set
        End Property
        Private _IsChangeOn_Z_Reason As List(Of String)
        Public Property IsChangeOn_Z_Reason As List(Of String)
            Get
                Return _IsChangeOn_Z_Reason
            End Get
            Set(value As List(Of String))
                _IsChangeOn_Z_Reason = value
            End Set
        End Property
        Private _IsChangeOn_I_Reason As List(Of String)
        Public Property IsChangeOn_I_Reason As List(Of String)
            Get
                Return _IsChangeOn_I_Reason
            End Get
            Set(value As List(Of String))
                _IsChangeOn_I_Reason = value
            End Set
        End Property
        Private _IsChangeOn_J_Reason As List(Of String)
        Public Property IsChangeOn_J_Reason As List(Of String)
            Get
                Return _IsChangeOn_J_Reason
            End Get
            Set(value As List(Of String))
                _IsChangeOn_J_Reason = value
            End Set
        End Property
        Private _IsChangeOn_K_Reason As List(Of String)
        Public Property IsChangeOn_K_Reason As List(Of String)
            Get
                Return _IsChangeOn_K_Reason
            End Get
            Set(value As List(Of String))
                _IsChangeOn_K_Reason = value
            End Set
        End Property

        Private _IsChangeOn_I1_Reason As List(Of String)
        Public Property IsChangeOn_I1_Reason As List(Of String)
            Get
                Return _IsChangeOn_I1_Reason
            End Get
            Set(value As List(Of String))
                _IsChangeOn_I1_Reason = value
            End Set
        End Property
        Private _IsChangeOn_J1_Reason As List(Of String)
        Public Property IsChangeOn_J1_Reason As List(Of String)
            Get
                Return _IsChangeOn_J1_Reason
            End Get
            Set(value As List(Of String))
                _IsChangeOn_J1_Reason = value
            End Set
        End Property
        Private _IsChangeOn_K1_Reason As List(Of String)
        Public Property IsChangeOn_K1_Reason As List(Of String)
            Get
                Return _IsChangeOn_K1_Reason
            End Get
            Set(value As List(Of String))
                _IsChangeOn_K1_Reason = value
            End Set
        End Property

        Private _IsChangeOn_I2_Reason As List(Of String)
        Public Property IsChangeOn_I2_Reason As List(Of String)
            Get
                Return _IsChangeOn_I2_Reason
            End Get
            Set(value As List(Of String))
                _IsChangeOn_I2_Reason = value
            End Set
        End Property
        Private _IsChangeOn_J2_Reason As List(Of String)
        Public Property IsChangeOn_J2_Reason As List(Of String)
            Get
                Return _IsChangeOn_J2_Reason
            End Get
            Set(value As List(Of String))
                _IsChangeOn_J2_Reason = value
            End Set
        End Property
        Private _IsChangeOn_K2_Reason As List(Of String)
        Public Property IsChangeOn_K2_Reason As List(Of String)
            Get
                Return _IsChangeOn_K2_Reason
            End Get
            Set(value As List(Of String))
                _IsChangeOn_K2_Reason = value
            End Set
        End Property

        ''' <summary>
        ''' Per-coordinate change flags are plain booleans, stored as given. Reading one says
        ''' nothing about whether the matching reason list holds any entries.
        ''' </summary>
        Private _IsChangeOn_X As Boolean
        Public Property IsChangeOn_X As Boolean
            Get
                Return _IsChangeOn_X
            End Get
            Set(value As Boolean)
                _IsChangeOn_X = value
            End Set
        End Property
        Private _IsChangeOn_Y As Boolean
        Public Property IsChangeOn_Y As Boolean
            Get
                Return _IsChangeOn_Y
            End Get
            Set(value As Boolean)
                _IsChangeOn_Y = value
            End Set
        End Property
        Private _IsChangeOn_Z As Boolean
        Public Property IsChangeOn_Z As Boolean
            Get
                Return _IsChangeOn_Z
            End Get
            Set(value As Boolean)
                _IsChangeOn_Z = value
            End Set
        End Property
        Private _IsChangeOn_I As Boolean
        Public Property IsChangeOn_I As Boolean
            Get
                Return _IsChangeOn_I
            End Get
            Set(value As Boolean)
                _IsChangeOn_I = value
            End Set
        End Property
        Private _IsChangeOn_J As Boolean
        Public Property IsChangeOn_J As Boolean
            Get
                Return _IsChangeOn_J
            End Get
            Set(value As Boolean)
                _IsChangeOn_J = value

            End Set
        End Property
        Private _IsChangeOn_K As Boolean
        Public Property IsChangeOn_K As Boolean
            Get
                Return _IsChangeOn_K
            End Get
            Set(value As Boolean)
                _IsChangeOn_K = value
            End Set
        End Property
        Private _IsChangeOn_I1 As Boolean
        Public Property IsChangeOn_I1 As Boolean
            Get
                Return _IsChangeOn_I1
            End Get
            Set(value As Boolean)
                _IsChangeOn_I1 = value
            End Set
        End Property

#End Region
    End Class
End Namespace
