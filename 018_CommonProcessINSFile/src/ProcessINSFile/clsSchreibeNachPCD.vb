' Collects the writers that insert commands into a PCDLRN part program, and adds a writer that
' temporarily shrinks prehit and retract so they fit inside a feature. ClsSchreibeNachPCD builds
' its sub-writers from one ClsCSVFeature, or from the feature of a CSV_OPR, and exposes them as
' properties. Its two RelayCommands fetch the active program's Commands from the application
' resource "AppPcd" during their can-execute checks. clsSchreibePrehitRetract reads the current
' Prehit, Retract and probe tip diameter through SolveExpression and compares them with the
' nominal feature radius. When they are too large it inserts modal commands with smaller values,
' and it remembers the old values so that a later call can insert commands restoring them.
Imports PCDLRN
Imports Common.Math.FastMath.nVector
Imports Common.Math.Basic
Imports PCDLRN.OBTYPE
Imports System.ComponentModel
Imports Common.Helper.nRelayCommand
Imports System.Collections.ObjectModel
Imports Common.PCDWrapper
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports Common.ProcessIPDFile.ProcessThePPCommands.nFastPathPositions
Imports Common.Math.Vector2D

Namespace ProcessINSFile

    ''' <summary>
    ''' Class to save the different functions to write to the PCD
    ''' </summary>
    <Serializable()> Public Class ClsSchreibeNachPCD

#Region "Private Fields"

        ''' <summary>
        ''' Stays Nothing until one of the can-execute handlers finds an active part program, and it
        ''' is also Nothing after deserialization because it is not serialized.
        ''' </summary>
        <NonSerialized()> Private Cmds As PCDLRN.Commands = Nothing
        Private _Opr As CSV_OPR
        Private _CSVFeature As ClsCSVFeature


        Private _PrehitRetract As clsSchreibePrehitRetract

        Private _Struktur As ClsSchreibeStruktur

        Private _Taster As ClsSchreibeTaster

        Private _Move As ClsSchreibeMove

        Private _Feature As ClsSchreibeFeature

        Private _Workplane As ClsSchreibeWorkplane

        Private _Gruppe As ClsSchreibeGruppe

        Private _Ausrichtung As ClsSchreibeAusrichtung

        ''' <summary>
        ''' Not serialized, so after deserialization these fields are Nothing and the property
        ''' getters rebuild them on first access.
        ''' </summary>
        <NonSerialized()> Private _Command_RemoveAllCommandsInTMPStructure As RelayCommand

        <NonSerialized()> Private _Command_SchreibeNominalesElementNachPCD As RelayCommand

#End Region

#Region "Sub Constructor"

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Every sub-writer built here shares the same CSVFeature instance; Ausrichtung is not
        ''' created and stays Nothing until it is assigned through its property.
        ''' </summary>
        Public Sub New(ByVal _CSVFeature As ClsCSVFeature)
            MyBase.New()

            ' A failure part way through shows a message box and leaves the writers that follow it
            ' as Nothing.
            Try

                CSVFeature = _CSVFeature

                PrehitRetract = New clsSchreibePrehitRetract(CSVFeature)

                Struktur = New ClsSchreibeStruktur(CSVFeature)

                Taster = New ClsSchreibeTaster(CSVFeature)

                Move = New ClsSchreibeMove(CSVFeature)

                Feature = New ClsSchreibeFeature(CSVFeature)

                Workplane = New ClsSchreibeWorkplane(CSVFeature)

                Gruppe = New ClsSchreibeGruppe(CSVFeature)

                ' Replaces any list already on the feature, so commands recorded before this
                ' constructor ran are no longer reachable through it.
                CSVFeature.RecentAddedCommandsList = New System.Collections.ObjectModel.ObservableCollection(Of Common.PCDWrapper.ClsCommandWrapper)

            Catch ex As Exception
                Dim _Err As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeNachPCD", "Sub New(1)")
                System.Windows.MessageBox.Show(ex.Message, _Err, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' Only PrehitRetract, Struktur and Taster are built here, all from Opr.CSVFeature; Move,
        ''' Feature, Workplane, Gruppe and Ausrichtung stay Nothing until set.
        ''' </summary>
        Public Sub New(ByVal _CSVOpr As CSV_OPR)

            MyBase.New()

            Try

                Opr = _CSVOpr

                PrehitRetract = New clsSchreibePrehitRetract(Opr.CSVFeature)

                Struktur = New ClsSchreibeStruktur(Opr.CSVFeature)

                Taster = New ClsSchreibeTaster(Opr.CSVFeature)

                ' The fresh list goes onto the CSV_OPR here, not onto its feature as in the other
                ' constructor.
                Opr.RecentAddedCommandsList = New System.Collections.ObjectModel.ObservableCollection(Of Common.PCDWrapper.ClsCommandWrapper)

            Catch ex As Exception

                Dim _Err As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeNachPCD", "Sub New(2)")
                System.Windows.MessageBox.Show(ex.Message, _Err, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
            End Try


        End Sub

#End Region

#Region "Properties"

        Public Property Opr As CSV_OPR
            Get
                Return _Opr
            End Get
            Set(value As CSV_OPR)
                _Opr = value
            End Set
        End Property

        Public Property CSVFeature As ClsCSVFeature
            Get
                Return _CSVFeature
            End Get
            Set(value As ClsCSVFeature)
                _CSVFeature = value
            End Set
        End Property

        Public Property PrehitRetract As clsSchreibePrehitRetract
            Get
                Return _PrehitRetract
            End Get
            Set(value As clsSchreibePrehitRetract)
                _PrehitRetract = value
            End Set
        End Property

        Public Property Struktur As ClsSchreibeStruktur
            Get
                Return _Struktur
            End Get
            Set(ByVal value As ClsSchreibeStruktur)
                _Struktur = value
            End Set
        End Property

        Public Property Taster As ClsSchreibeTaster
            Get
                Return _Taster
            End Get
            Set(ByVal value As ClsSchreibeTaster)
                _Taster = value
            End Set
        End Property

        Public Property Move As ClsSchreibeMove
            Get
                Return _Move
            End Get
            Set(ByVal value As ClsSchreibeMove)
                _Move = value
            End Set
        End Property

        Public Property Feature As ClsSchreibeFeature
            Get
                Return _Feature
            End Get
            Set(ByVal value As ClsSchreibeFeature)
                _Feature = value
            End Set
        End Property

        Public Property Workplane As ClsSchreibeWorkplane
            Get
                Return _Workplane
            End Get
            Set(ByVal value As ClsSchreibeWorkplane)
                _Workplane = value
            End Set
        End Property
        Public Property Gruppe As ClsSchreibeGruppe
            Get
                Return _Gruppe
            End Get
            Set(ByVal value As ClsSchreibeGruppe)
                _Gruppe = value
            End Set
        End Property
        Public Property Ausrichtung As ClsSchreibeAusrichtung
            Get
                Return _Ausrichtung
            End Get
            Set(ByVal value As ClsSchreibeAusrichtung)
                _Ausrichtung = value
            End Set
        End Property

        Public ReadOnly Property Command_RemoveAllCommandsInTMPStructure As RelayCommand
            Get
                ' Created on first access and then reused, so bindings keep receiving the same
                ' RelayCommand instance.
                If _Command_RemoveAllCommandsInTMPStructure Is Nothing _
                Then _Command_RemoveAllCommandsInTMPStructure = New RelayCommand(AddressOf RemoveAllCommandsInTMPStructure,
                      AddressOf CanRemoveAllCommandsInTMPStructure)
                Return _Command_RemoveAllCommandsInTMPStructure
            End Get
        End Property

        Public ReadOnly Property Command_SchreibeNominalesElementNachPCD As RelayCommand
            Get
                If _Command_SchreibeNominalesElementNachPCD Is Nothing _
                Then _Command_SchreibeNominalesElementNachPCD = New RelayCommand(AddressOf SchreibeNominalesElementNachPCD,
                      AddressOf CanSchreibeNominalesElementNachPCD)
                Return _Command_SchreibeNominalesElementNachPCD
            End Get
        End Property

#End Region


#Region "Command Bindings"


        ''' <summary>
        ''' Deletes the whole command range between the temporary start and end labels that Struktur
        ''' recorded. It relies on Cmds having been filled by the can-execute check and on both
        ''' label wrappers being set; any failure is only shown in a message box.
        ''' </summary>
        Private Sub RemoveAllCommandsInTMPStructure(ByVal obj As Object)
            Dim _Err As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeNachPCD", "Command_RemoveAllCommandsInTMPStructure")
            Try

                Cmds.RemoveCommandRange(Struktur.wTmpStartlabelCmd.Command, Struktur.wTmpEndlabelCmd.Command)

            Catch ex As Exception

                System.Windows.MessageBox.Show(ex.Message, _Err, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
            End Try

        End Sub

        Private Function CanRemoveAllCommandsInTMPStructure(ByVal obj As Object) As Boolean
            Dim _Result As Boolean

            ' The program lookup is retried on every call until it succeeds; TryCast yields
            ' Nothing when the resource is missing or has another type, which keeps the command
            ' disabled.
            If Cmds Is Nothing Then
                Dim _app As PCDLRN.Application = TryCast(System.Windows.Application.Current.TryFindResource("AppPcd"), PCDLRN.Application)
                If _app IsNot Nothing Then
                    Dim _prg As PCDLRN.PartProgram = _app.ActivePartProgram
                    If _prg IsNot Nothing Then Cmds = _prg.Commands
                End If
            End If

            If Struktur IsNot Nothing AndAlso Cmds IsNot Nothing Then
                ' Enabled only while Struktur finds its temporary structure in the program, which
                ' is the range the execute handler removes.
                _Result = Struktur.VerifyIsTMPStructurePresent(Cmds)
            Else
                _Result = False
            End If
            Return _Result
        End Function

        Private Sub SchreibeNominalesElementNachPCD(ByVal obj As Object)
            Dim _Err As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeNachPCD", "Command_SchreibeNominalesElementNachPCD")
            Try
                ' Both inserts are positioned at whatever command PCDLRN reports as current at the
                ' moment of each call.
                Struktur.TmpStrukturLabel(Cmds.CurrentCommand)

                Struktur.CSVFeature.Schreibe.Feature.WriteNominalFeatureWithLineInFeatureDirection(Cmds.CurrentCommand, Struktur.CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD)

                ' Pauses execution only when a debugger is attached; it has no effect otherwise.
                If System.Diagnostics.Debugger.IsAttached Then Stop


            Catch ex As Exception

                System.Windows.MessageBox.Show(ex.Message, _Err, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
            End Try

        End Sub


        Private Function CanSchreibeNominalesElementNachPCD(ByVal obj As Object) As Boolean
            Dim _Result As Boolean

            If Cmds Is Nothing Then
                Dim _app As PCDLRN.Application = TryCast(System.Windows.Application.Current.TryFindResource("AppPcd"), PCDLRN.Application)
                If _app IsNot Nothing Then
                    Dim _prg As PCDLRN.PartProgram = _app.ActivePartProgram
                    If _prg IsNot Nothing Then Cmds = _prg.Commands
                End If
            End If

            If Struktur IsNot Nothing AndAlso Cmds IsNot Nothing Then
                ' The command is enabled only when no command can be found under the feature's
                ' Group_Definition label, so the nominal element cannot be written again once that
                ' label exists.
                If CType(Cmds, PCDLRN.Commands).Item(Struktur.CSVFeature.FeatureLabel.Group_Definition) Is Nothing Then
                    _Result = True
                Else
                    _Result = False
                End If

            Else
                _Result = False
            End If
            Return _Result
        End Function


#End Region
    End Class

    ''' <summary>
    ''' This class contains the function to write the prehit retract commands.
    ''' </summary>
    <Serializable()> Public Class clsSchreibePrehitRetract
        Inherits ClsSchreibeBaseClass

#Region "Private Member"

        ''' <summary>
        ''' Captured by ResetPrehitAndRetractToMaxValues before any change, and written back by
        ''' SetPrehitAndRetractToPreviousValues.
        ''' </summary>
        Private _PreviousPrehitValue As Double
        Private _PreviousRetractValue As Double


        ''' <summary>
        ''' Record whether a reset actually inserted a smaller value, so the restore step only
        ''' undoes the commands that were really written.
        ''' </summary>
        Private _IsPrehitWasSetToASmalerValue As Boolean

        Private _IsRetractWasSetToASmalerValue As Boolean


#End Region

#Region "Sub New"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal _CSVFeature As ClsCSVFeature)
            MyBase.New(_CSVFeature)
        End Sub
#End Region

#Region "Functions & Subs"

        ''' <summary>
        ''' Write a new Prehit distance command with the Prehit the Feature radius is
        ''' </summary>
        ''' <param name="Cmd"></param>
        Public Function ResetPrehitToMaxValue(ByRef Cmd As PCDLRN.Command) As Boolean
            Dim _Result As Boolean = False

            Try

                Dim _cmds As PCDLRN.Commands = Cmd.Parent
                ' The probe tip diameter and the current prehit are both evaluated through Cmd, so
                ' they reflect the settings in effect at that point of the program.
                Dim _Probedata As PCDLRN.Variable = Cmd.SolveExpression("PROBEDATA(""TDIAM"")")
                Dim _Prehit, _NominalRadius, _TdiamHalbe As Double
                _Prehit = CSVFeature.GetCurrentPrehit(Cmd)
                _NominalRadius = GetNominalFeatureRadiusFromCSVFeature()

                _TdiamHalbe = _Probedata.DoubleValue / 2


                ' The prehit plus half the tip must fit inside the nominal radius. Example: a
                ' diameter of 10 gives a radius of 5 and a tip of 4 gives a half of 2; a prehit of
                ' 4 gives 5 < 6, so a prehit of 3 is written, while a prehit of 2 gives 5 < 4,
                ' which is false, so nothing is written and False is returned.
                If _NominalRadius < (_Prehit + _TdiamHalbe) Then
                    Dim _neuPrehit As Double = _NominalRadius - _TdiamHalbe
                    ' Cmd is passed on ByRef, so the caller's reference ends up on the inserted
                    ' prehit command.
                    PrehitDistance(Cmd, _neuPrehit)
                    _Result = True
                End If


            Catch ex As Exception
                Dim _Err As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeNachPCD", "ResetPrehitToMaxValue")
                System.Windows.MessageBox.Show(ex.Message, _Err, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
            End Try

            Return _Result

        End Function

        ''' <summary>
        ''' Write a new retract distance command with the Prehit the Feature radius is
        ''' </summary>
        ''' <param name="Cmd"></param>
        ''' <remarks>
        ''' check if the current retract plus the half Tdiamometer value for the pref is larger then the feature radius
        ''' </remarks>
        Public Function ResetRetractToMaxValue(ByRef Cmd As PCDLRN.Command) As Boolean
            Dim _result As Boolean = False

            Try

                Dim _cmds As PCDLRN.Commands = Cmd.Parent
                Dim _Probedata As PCDLRN.Variable = Cmd.SolveExpression("PROBEDATA(""TDIAM"")")
                Dim _retract, _NominalRadius, _TdiamHalbe As Double
                _retract = CSVFeature.GetCurrentRetract(Cmd)
                _NominalRadius = GetNominalFeatureRadiusFromCSVFeature()

                _TdiamHalbe = _Probedata.DoubleValue / 2


                ' The same rule as for prehit: with a radius of 5 and a half tip of 2, a retract
                ' of 3.5 gives 5 < 5.5, so a retract of 3 is inserted.
                If _NominalRadius < (_retract + _TdiamHalbe) Then
                    Dim _NewRetract As Double = _NominalRadius - _TdiamHalbe
                    RetractDistance(Cmd, _NewRetract)
                    _result = True
                End If


            Catch ex As Exception

                Dim _Err As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeNachPCD", "ResetRetractToMaxValue")
                System.Windows.MessageBox.Show(ex.Message, _Err, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
            End Try
            Return _result
        End Function

        ''' <summary>
        ''' Call this before SetPrehitAndRetractToPreviousValues on the same instance, because that
        ''' method reads the values and flags stored here.
        ''' </summary>
        Public Function ResetPrehitAndRetractToMaxValues(ByRef Cmd As PCDLRN.Command) As Boolean

            Dim _Result As Boolean = False

            Try
                Dim _cmds As PCDLRN.Commands = Cmd.Parent

                ' The old settings are read before either reset runs, so the saved values are the
                ' ones that applied before any new modal command was inserted.
                _PreviousPrehitValue = GetCurrentPrehit(Cmd)
                _PreviousRetractValue = GetCurrentRetract(Cmd)

                ' Cmd advances to each inserted command, so a retract command, if one is needed,
                ' follows the prehit command.
                _IsPrehitWasSetToASmalerValue = CSVFeature.Schreibe.PrehitRetract.ResetPrehitToMaxValue(Cmd)
                _IsRetractWasSetToASmalerValue = CSVFeature.Schreibe.PrehitRetract.ResetRetractToMaxValue(Cmd)

            Catch ex As Exception

                Dim _Err As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeNachPCD", "ResetPrehitAndRetractToMaxValues")
                System.Windows.MessageBox.Show(ex.Message, _Err, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
            End Try

            Return _Result
        End Function

        ''' <summary>
        ''' Inserts a restoring command only for a value that was actually lowered; each insert goes
        ''' after Cmd and moves Cmd forward, as in the reset.
        ''' </summary>
        Public Function SetPrehitAndRetractToPreviousValues(ByRef Cmd As PCDLRN.Command) As Boolean

            Dim _Result As Boolean = False

            Try
                Dim _cmds As PCDLRN.Commands = Cmd.Parent

                If _IsPrehitWasSetToASmalerValue Then
                    PrehitDistance(Cmd, _PreviousPrehitValue)
                End If

                If _IsRetractWasSetToASmalerValue Then
                    RetractDistance(Cmd, _PreviousRetractValue)
                End If


            Catch ex As Exception

                Dim _Err As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeNachPCD", "SetPrehitAndRetractToPreviousValues")
                System.Windows.MessageBox.Show(ex.Message, _Err, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
            End Try

            Return _Result
        End Function

        ''' <summary>
        ''' Supplies the limit that both reset methods compare the prehit and the retract against.
        ''' </summary>
        Private Function GetNominalFeatureRadiusFromCSVFeature() As Double
            ' The fallback chain is GetTELRILIN_DIAMETER, then Var1, then 4, so the radius is 2 when
            ' neither is set. CDbl parses with the current culture; text it cannot read shows a
            ' message and returns the default radius of 2.
            Dim _Result As Double = 2.0
            Try
                Dim _dmyStr As String = CSVFeature.GetTELRILIN_DIAMETER()
                If String.IsNullOrEmpty(_dmyStr) Then _dmyStr = CSVFeature.Var1
                If String.IsNullOrEmpty(_dmyStr) Then _dmyStr = "4"


                _Result = CDbl(_dmyStr) / 2.0


            Catch ex As Exception
                Dim _Err As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "clsSchreibePrehitRetract", "GetNominalFeatureRadiusFromCSVFeature")
                System.Windows.MessageBox.Show(ex.Message, _Err, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
            End Try
            Return _Result


        End Function

        ''' <summary>
        ''' Inserts a modal prehit command right after Cmd and reassigns Cmd to it, so the caller
        ''' keeps writing after the new command; Value.ToString uses the current culture.
        ''' </summary>
        Public Sub PrehitDistance(ByRef Cmd As PCDLRN.Command, ByVal Value As Double)

            Try

                Dim cmds As PCDLRN.Commands = Cmd.Parent
                cmds.InsertionPointAfter(Cmd)
                Cmd = cmds.Add(OBTYPE.OB_MODAL_PREHIT, True)
                Cmd.Marked = True
                Cmd.PutText(Value.ToString, ENUM_FIELD_TYPES.FLD_PREHIT_DIST_VALUE, 0)

            Catch ex As Exception

                Dim _Err As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "clsSchreibePrehitRetract", "PrehitDistance")
                System.Windows.MessageBox.Show(ex.Message, _Err, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
            End Try

        End Sub

        ''' <summary>
        ''' Inserts a modal retract command right after Cmd, calls ArmZuweisen with NOTDEFINED, and
        ''' reassigns Cmd to the new command, as PrehitDistance does.
        ''' </summary>
        Public Sub RetractDistance(ByRef Cmd As PCDLRN.Command, ByVal Value As Double)


            Try

                Dim cmds As PCDLRN.Commands = Cmd.Parent
                cmds.InsertionPointAfter(Cmd)
                cmds.InsertionPointAfter(Cmd)
                Cmd = cmds.Add(OBTYPE.OB_MODAL_RETRACT, True)
                ArmZuweisen(Cmd, ENUM_ARMASSIGNMENT.NOTDEFINED)
                Cmd.Marked = True
                Cmd.PutText(Value.ToString, ENUM_FIELD_TYPES.FLD_PREHIT_DIST_VALUE, 0)

            Catch ex As Exception

                Dim _Err As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeNachPCD", "RetractDistance")
                System.Windows.MessageBox.Show(ex.Message, _Err, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
            End Try
        End Sub


        ''' <summary>
        ''' Evaluates GetSetting("Retract") through Cmd; returns 0 when Cmd is Nothing or the
        ''' evaluation throws, so 0 cannot be told apart from a failure.
        ''' </summary>
        Public Function GetCurrentRetract(ByRef Cmd As PCDLRN.Command) As Double
            Dim _Result As Double = 0.0
            Try

                If Cmd IsNot Nothing Then
                    Dim _retractVar As PCDLRN.Variable = Cmd.SolveExpression("GetSetting(""Retract"")")
                    _Result = _retractVar.DoubleValue
                End If


            Catch ex As Exception
                Dim _Err As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeNachPCD", "GetCurrentRetract")
                System.Windows.MessageBox.Show(ex.Message, _Err, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
            End Try


            Return _Result
        End Function

        ''' <summary>
        ''' The prehit counterpart of GetCurrentRetract, with the same result of 0 for a Nothing Cmd
        ''' or a failed evaluation.
        ''' </summary>
        Public Function GetCurrentPrehit(ByVal Cmd As PCDLRN.Command) As Double
            Dim _Result As Double = 0.0
            Try

                If Cmd IsNot Nothing Then
                    Dim _retractVar As PCDLRN.Variable = Cmd.SolveExpression("GetSetting(""Prehit"")")
                    _Result = _retractVar.DoubleValue
                End If

            Catch ex As Exception
                Dim _Err As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeNachPCD", "GetCurrentPrehit")
                System.Windows.MessageBox.Show(ex.Message, _Err, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
            End Try


            Return _Result
        End Function

#End Region

    End Class
End Namespace
