' Drives a window where the user loads entries for a routine, turns selected entries into trace
' targets and sends them. Setting Routine clears earlier rows. AddSource reads into
' DimensionsSource and rebuilds LcvDimensionsSource. Rows ticked through IsItemSelected feed
' AddTarget, which builds ClsTarget rows from CurTraceName, CurTraceMsg and CurTraceValue.
' RemoveTarget and CleanTarget trim that list, and SendTrace sends it and then empties it. Each
' command is a RelayCommand created on first read, whose CanExecute function reads the same
' collections and the IsBusy flag.
Imports TraceConfig.Utils
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input
Imports System.ComponentModel
Imports System.Reflection
Imports TraceConfig.Models
Imports System.IO
Imports System.Windows.Data

Namespace ViewModels
Public Class MainViewModel

    Inherits PropertyChangedBase

    Property Title As String




#Region "Properties"

    ''' <summary>
    ''' These auto-properties raise no change notification, so replacing one of them does not update
    ''' bindings; only properties whose setters call NotifyOfPropertyChange do.
    ''' </summary>
    Property AppSettings As Models.Settings
    Property Traces As ObservableCollection(Of String)
    Property Languages As ObservableCollection(Of String)
    Property View As Application

    ''' <summary>
    ''' True only while AddSource_Execute awaits its read, so CanAddSource, and with it
    ''' CanSendTrace, return False during a load. It is a plain field and raises no notification.
    ''' </summary>
    Private IsBusy As Boolean = False


#End Region


    ''' <summary>
    ''' Both row collections start empty rather than Nothing, so CanAddTarget's TraceTarget.Any and
    ''' the other Can checks work before any read. View keeps Application.Current, which
    ''' CloseWindow_Execute reads through VM.View.
    ''' </summary>
    Sub New()


        Traces = GetTracefields()
        Languages = New ObservableCollection(Of String) From {"English", "Deutsch"}
        DimensionsSource = New ObservableCollection(Of ClsSource)
        TraceTarget = New ObservableCollection(Of ClsTarget)
        View = Application.Current

    End Sub

#Region "Routine"

    Private _Routine As String
    Public Property Routine As String
        Get
            Return _Routine
        End Get
        Set(value As String)

            ' Only a real change clears anything, and the first assignment from Nothing keeps
            ' existing lists. Later switches drop loaded sources and built targets so no rows from
            ' the previous routine remain. LcvDimensionsSource is rebuilt only when the source
            ' list had rows.
            If _Routine <> value Then
                If _Routine IsNot Nothing Then
                    If DimensionsSource?.Count > 0 Then
                        DimensionsSource = New ObservableCollection(Of ClsSource)
                        NotifyOfPropertyChange(NameOf(DimensionsSource))
                        LcvDimensionsSource = New ListCollectionView(DimensionsSource)
                        NotifyOfPropertyChange(NameOf(LcvDimensionsSource))
                    End If
                    If TraceTarget?.Count > 0 Then
                        TraceTarget = New ObservableCollection(Of ClsTarget)
                        NotifyOfPropertyChange(NameOf(TraceTarget))
                    End If
                End If

                _Routine = value
                NotifyOfPropertyChange(NameOf(Routine))
            End If
        End Set
    End Property

#End Region

#Region "AddSource"

    Private _DimensionsSource As ObservableCollection(Of ClsSource)
    Public Property DimensionsSource As ObservableCollection(Of ClsSource)
        Get
            Return _DimensionsSource
        End Get
        Set(value As ObservableCollection(Of ClsSource))
            ' Reference check: assigning the same collection object raises nothing, while any new
            ' collection, even an empty one, notifies.
            If _DimensionsSource Is value Then
                Return
            End If
            _DimensionsSource = value

            NotifyOfPropertyChange(NameOf(DimensionsSource))

        End Set
    End Property

    Private _lcvDimensionsSource As ListCollectionView
    Public Property LcvDimensionsSource As ListCollectionView
        Get
            Return _lcvDimensionsSource
        End Get
        Set(value As ListCollectionView)
            ' No equality check here, so every assignment notifies.
            _lcvDimensionsSource = value
            NotifyOfPropertyChange(NameOf(LcvDimensionsSource))
        End Set
    End Property

    Private _SelectedSourceItem As ClsSource
    Public Property SelectedSourceItem As ClsSource
        Get
            Return _SelectedSourceItem
        End Get
        Set(value As ClsSource)
            If _SelectedSourceItem Is value Then
                Return
            End If
            _SelectedSourceItem = value
            NotifyOfPropertyChange(NameOf(SelectedSourceItem))

        End Set
    End Property


    Private _AddSource As ICommand

    ''' <summary>
    ''' Add one or multiple Sources
    ''' </summary>
    ''' <value>ICommand to add Source item/(s)</value>
    ''' <returns>ICommand to add Source item/(s)</returns>
    Public Property AddSource As ICommand
        Get
            ' The command is built once on first read and then cached. The setter can replace it.
            If _AddSource Is Nothing Then
                _AddSource = New RelayCommand(AddressOf AddSource_Execute, AddressOf CanAddSource)
            End If

            Return _AddSource
        End Get

        Set(value As ICommand)
            _AddSource = value
        End Set

    End Property

    Private Function CanAddSource() As Boolean
        ' AndAlso stops at the first False, so EqualUserPrivileg and RoutineConnected run only
        ' when the earlier conditions hold.
        Return Not IsBusy AndAlso EqualUserPrivileg(False) AndAlso RoutineConnected()
    End Function


    ''' <summary>
    ''' Async Sub cannot hand exceptions to its caller, so every failure of the read must be caught
    ''' inside.
    ''' </summary>
    Private Async Sub AddSource_Execute(obj As Object)

        IsBusy = True

        Try
            Pcd = New ClsPcd

            ' Targets are emptied before the read starts, so targets built from an earlier read
            ' are gone even when this read fails.
            TraceTarget = New ObservableCollection(Of ClsTarget)

            ' GetPcdValues and the wait on its Result run on a thread-pool thread, keeping the UI
            ' thread free. The code after the Await resumes on the captured context.
            DimensionsSource = Await Task.Run(Function() GetPcdValues().Result)
            ' A ListCollectionView is tied to one source collection, so it is rebuilt each time
            ' DimensionsSource is replaced.
            LcvDimensionsSource = New ListCollectionView(DimensionsSource)

            'Reset
            SelectedSourceItem = Nothing
        Catch ex As Exception
            ' A failed read is shown, and loading and sending are enabled again.
            GetError.Report(ex, True, "AddSource_Execute")
        Finally
            IsBusy = False
        End Try

    End Sub

#End Region

#Region "AddTarget"

    Private _TraceTarget As ObservableCollection(Of ClsTarget)
    Public Property TraceTarget As ObservableCollection(Of ClsTarget)
        Get
            Return _TraceTarget
        End Get
        Set(value As ObservableCollection(Of ClsTarget))
            If _TraceTarget Is value Then
                Return
            End If
            _TraceTarget = value
            NotifyOfPropertyChange(NameOf(TraceTarget))
        End Set
    End Property


    Private _AddTarget As ICommand
    Public Property AddTarget As ICommand
        Get
            If _AddTarget Is Nothing Then
                _AddTarget = New RelayCommand(AddressOf AddTarget_Execute, AddressOf CanAddTarget)
            End If
            Return _AddTarget
        End Get

        Set(value As ICommand)
            _AddTarget = value
        End Set

    End Property

    Private Function CanAddTarget() As Boolean

        ' True when at least one ticked source row has no target yet with the same Dimension under
        ' CurTraceName. For example, with D1 and D2 ticked and only D1 present under K8507, it
        ' returns True. With both present, or with an empty name, it returns False.
        Dim hasSelection = SelectedSourceItems?.Count > 0

        If hasSelection AndAlso Not String.IsNullOrEmpty(CurTraceName) Then
            For Each src In SelectedSourceItems
                If Not TraceTarget.Any(Function(x) x.Dimension = src.Dimension AndAlso x.KName = CurTraceName) Then
                    Return True
                End If
            Next
        End If

        Return False

    End Function

    Private _SelectedSourceItems As List(Of ClsSource)
    Public ReadOnly Property SelectedSourceItems As List(Of ClsSource)
        Get
            ' When DimensionsSource is Nothing or empty, for example after the routine changed,
            ' this is Nothing, so no selection from an earlier read is used.
            If DimensionsSource?.Count > 0 Then
                ' Built again on every read from the IsItemSelected flags, so ticks made in the
                ' view are picked up without separate tracking.
                _SelectedSourceItems = DimensionsSource.Where(Function(x) x.IsItemSelected).ToList
            Else
                _SelectedSourceItems = Nothing
            End If
            Return _SelectedSourceItems
        End Get
    End Property


    Private Sub AddTarget_Execute(obj As Object)

        ' Frame 0 is this method itself, so its name becomes the caption of the error box below.
        Dim curMethodName As String = New StackTrace().GetFrame(0).GetMethod().Name

        Try
            If SelectedSourceItems?.Count > 0 AndAlso Not String.IsNullOrWhiteSpace(CurTraceName) Then
                Select Case CurTraceName
                    Case "K8507/0"
                        ' An existing empty string is kept here, since only Nothing is replaced.
                        ' SendTrace_Execute also replaces an empty value.
                        If CurTraceValue Is Nothing Then
                            CurTraceValue = "0"
                        End If
                    Case "K8504"
                        ' The new value is one more than the largest existing K8504 value, so "0"
                        ' and "2" give "3". CInt throws on a non-numeric value, which lands in the
                        ' Catch. The value is computed once, so every row added in this call
                        ' shares it.
                        Dim xvalues = TraceTarget.Where(Function(c) c.KName = CurTraceName).Select(Function(c) c.KValue).ToArray
                        CurTraceValue = IIf(xvalues.Length > 0, (xvalues.Max(Function(v) CInt(v)) + 1).ToString, "0").ToString
                End Select

                For Each dimension In SelectedSourceItems
                    ' Pairs of Dimension and trace name already present are skipped, so repeating
                    ' the command only adds the missing rows.
                    If Not TraceTarget.Any(Function(x) x.Dimension = dimension.Dimension AndAlso x.KName = CurTraceName) Then
                        Dim curMsg As String = CurTraceMsg
                        ' An entered CurTraceMsg is used for every added row. Without one, names
                        ' ending in "/0" use the name alone, and others append the dimension, e.g.
                        ' "K8507" and "D1" give "K8507_D1".
                        If String.IsNullOrEmpty(curMsg) Then
                            If CurTraceName.EndsWith("/0") = True Then
                                curMsg = CurTraceName
                            Else
                                curMsg = $"{CurTraceName}_{dimension.Dimension}"
                            End If
                        End If

                        ' Dimension, Symbol, UidHi and UidLo are copied from the source row. The
                        ' name, value and message come from the current trace fields.
                        TraceTarget.Add(New ClsTarget With {.Dimension = dimension.Dimension, .Symbol = dimension.Symbol, .Msg = curMsg, .KName = CurTraceName, .KValue = CurTraceValue, .UidHi = dimension.UidHi, .UidLo = dimension.UidLo})

                    End If
                Next

                'Reset
                SelectedSourceItem = Nothing
            End If

        Catch ex As Exception
            Mdl_Functions.MessageBox.Show(ex.Message, curMethodName, Interfaces.MessageBoxButton.OK, Interfaces.MessageBoxImage.Error)
        End Try

    End Sub

#End Region

#Region "RemoveTarget"

    Private _RemoveTarget As ICommand

    ''' <summary>
    ''' Remove one or multiple selected Targets
    ''' </summary>
    ''' <value>ICommand to remove Target item/(s)</value>
    ''' <returns>ICommand to remove Target item/(s)</returns>
    Public Property RemoveTarget As ICommand
        Get
            If _RemoveTarget Is Nothing Then
                _RemoveTarget = New RelayCommand(AddressOf RemoveTarget_Execute, AddressOf CanRemoveTarget)
            End If

            Return _RemoveTarget
        End Get

        Set(value As ICommand)
            _RemoveTarget = value
        End Set

    End Property

    Private _SelectedTargetItems As List(Of ClsTarget)
    Public ReadOnly Property SelectedTargetItems As List(Of ClsTarget)
        Get
            ' When TraceTarget is empty or Nothing the field is not updated, and the list from the
            ' previous read is returned. CanRemoveTarget checks TraceTarget.Count first, so it
            ' does not depend on that list.
            If TraceTarget?.Count > 0 Then
                _SelectedTargetItems = TraceTarget.Where(Function(x) x.IsItemSelected).ToList
            End If
            Return _SelectedTargetItems
        End Get
    End Property


    Private Function CanRemoveTarget() As Boolean

        Return TraceTarget IsNot Nothing AndAlso TraceTarget.Count > 0 AndAlso SelectedTargetItems IsNot Nothing AndAlso SelectedTargetItems.Count > 0

    End Function


    Private Sub RemoveTarget_Execute(obj As Object)

        If SelectedTargetItems?.Count > 0 Then

            ' ToList takes a snapshot so the collection is not changed while it is being
            ' enumerated. All calls Remove on each snapshot row and would stop only at a False
            ' result.
            TraceTarget.Where(Function(x) x.IsItemSelected).ToList.All(Function(y) As Boolean
                                                                           Return TraceTarget.Remove(y)

                                                                       End Function)

        End If

    End Sub

#End Region

#Region "CleanTarget"

    Private _CleanTarget As ICommand

    ''' <summary>
    ''' Clean Target List
    ''' </summary>
    ''' <value>ICommand to clean Target List</value>
    ''' <returns>ICommand to clean Target List</returns>
    Public Property CleanTarget As ICommand
        Get
            If _CleanTarget Is Nothing Then
                _CleanTarget = New RelayCommand(AddressOf CleanTarget_Execute, AddressOf CanCleanTarget)
            End If

            Return _CleanTarget
        End Get

        Set(value As ICommand)
            _CleanTarget = value
        End Set

    End Property


    Private Function CanCleanTarget() As Boolean

        Return TraceTarget IsNot Nothing AndAlso TraceTarget.Count > 0

    End Function


    Private Sub CleanTarget_Execute(obj As Object)

        If TraceTarget?.Count > 0 Then

            ' Iterating a copy allows removal inside the loop. Each row is unticked before it
            ' leaves, and removing rows one at a time raises one Remove notification per row.
            For Each elem In TraceTarget.ToList
                elem.IsItemSelected = False
                TraceTarget.Remove(elem)
            Next

        End If

    End Sub

#End Region

#Region "CreateTraceMsg"

    Private _CurTraceMsg As String
    Public Property CurTraceMsg As String
        Get
            Return _CurTraceMsg
        End Get
        Set(value As String)
            ' The shared String.Equals accepts Nothing, and it treats Nothing and an empty string
            ' as different, so switching between them notifies.
            If String.Equals(_CurTraceMsg, value) Then
                Exit Property
            End If

            _CurTraceMsg = value
            NotifyOfPropertyChange(NameOf(CurTraceMsg))
        End Set
    End Property


    Private _CurTraceName As String
    Public Property CurTraceName As String
        Get
            Return _CurTraceName
        End Get
        Set(value As String)
            If String.Equals(_CurTraceName, value) Then
                Exit Property
            End If

            _CurTraceName = value

            ' A name missing from VM.Traces is appended there before the change is announced.
            If Not VM.Traces.Contains(_CurTraceName) Then
                VM.Traces.Add(_CurTraceName)
            End If

            NotifyOfPropertyChange(NameOf(CurTraceName))
        End Set
    End Property


    Private _CurTraceValue As String
    Public Property CurTraceValue As String
        Get
            Return _CurTraceValue
        End Get
        Set(value As String)
            If String.Equals(_CurTraceValue, value) Then
                Exit Property
            End If

            _CurTraceValue = value
            NotifyOfPropertyChange(NameOf(CurTraceValue))
        End Set
    End Property


#End Region

#Region "SendTrace"

    Private _SendTrace As ICommand

    ''' <summary>
    ''' Send trace
    ''' </summary>
    ''' <value>ICommand to start the function</value>
    ''' <returns>ICommand to start the function</returns>
    Public Property SendTrace As ICommand
        Get
            If _SendTrace Is Nothing Then
                _SendTrace = New RelayCommand(AddressOf SendTrace_Execute, AddressOf CanSendTrace)
            End If

            Return _SendTrace
        End Get

        Set(value As ICommand)
            _SendTrace = value
        End Set

    End Property


    Private Function CanSendTrace() As Boolean

        ' Sending needs at least one target plus every condition for loading, so it is blocked
        ' during a read or when either privilege or connection check fails.
        Return TraceTarget IsNot Nothing AndAlso TraceTarget.Count > 0 AndAlso CanAddSource()

    End Function


    Private Sub SendTrace_Execute(obj As Object)

        Try
            Dim curName As String = CurTraceName
            ' A blank name sends nothing, clears nothing and shows no message.
            If Not String.IsNullOrWhiteSpace(curName) Then
                Select Case curName
                    Case "K8507/0"
                        If String.IsNullOrEmpty(CurTraceValue) Then
                            CurTraceValue = "0"
                        End If

                End Select
                ' Targets are emptied only after SendTraceField returns. If it throws, the Catch
                ' reports the error and the targets stay in the list.
                SendTraceField()
                CleanTarget_Execute(Nothing)
            End If
        Catch ex As Exception
            GetError.Report(ex, True, "SendTrace_Execute")
        End Try

    End Sub

#End Region

#Region "CloseWindow"

    Private _CloseWindow As ICommand
    Public ReadOnly Property CloseWindow As ICommand
        Get
            If _CloseWindow Is Nothing Then
                _CloseWindow = New RelayCommand(AddressOf CloseWindow_Execute)
            End If

            Return _CloseWindow
        End Get
    End Property


    ''' <summary>
    ''' Shared, so it reaches the application through VM.View instead of an instance field and needs
    ''' no view model instance.
    ''' </summary>
    Public Shared Sub CloseWindow_Execute(obj As Object)

        Dim currentApp As Application = VM.View

        ' The window closes only when the application object exists. JobBeforeClosing runs before
        ' the main window closes.
        If currentApp IsNot Nothing Then
            JobBeforeClosing()
            currentApp.MainWindow?.Close()

        End If

    End Sub

#End Region


#Region "Private Methods"

    ''' <summary>
    ''' Reads TraceFields.json from the application's base directory as a list of strings. A
    ''' missing, empty or unreadable file yields the same three built-in names, and failures are
    ''' also reported, so both default lists must be kept identical.
    ''' </summary>
    Private Shared Function GetTracefields() As ObservableCollection(Of String)
        Try
            Dim filePath As String = System.AppDomain.CurrentDomain.BaseDirectory
            Dim rtnList = ReadJsonFile(Of ObservableCollection(Of String))(Path.Combine(filePath, "TraceFields.json"))

            ' Nothing or an empty list both fall through to the defaults.
            If rtnList?.Count > 0 Then
                Return rtnList

            Else
                'default value
                Return New ObservableCollection(Of String) From {"K8504", "K8507/0", "K8507"}

            End If

        Catch ex As Exception
            GetError.Report(ex, True, "GetTracefields")

        End Try

        'default value
        Return New ObservableCollection(Of String) From {"K8504", "K8507/0", "K8507"}

    End Function



#End Region


End Class
End Namespace
