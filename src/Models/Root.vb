' Holds the application settings and applies their side effects when they change. Root wraps a
' Settings instance under TraceFieldConfigurator. Each Settings setter stores the value, raises
' change notification, then acts on the running application through VM.View. A theme change swaps
' the application resources, a window state change goes to the main window, and a language change
' restarts the process. These effects run only when the new value differs from the stored one.
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Input

Imports TraceConfig.Utils

Namespace Models

    Public Class Root

        ''' <summary>
        ''' Stays Nothing when Root is built with the parameterless constructor.
        ''' </summary>
        Public Property TraceFieldConfigurator As Settings

        Public Sub New()

        End Sub

        Public Sub New(ByVal appSettings As Settings)
            Me.TraceFieldConfigurator = appSettings
        End Sub

    End Class

    Public Class Settings
        Inherits PropertyChangedBase

        Private _ChangeTheme As ICommand

        Private _Language As String
        Public Property Language As String
            Get
                Return _Language
            End Get
            Set(value As String)
                ' Comparing first keeps a repeated assignment from restarting the application; VB
                ' string comparison also treats Nothing and "" as equal, so setting "" on a fresh
                ' instance does nothing.
                If _Language <> value Then
                    _Language = value
                    NotifyOfPropertyChange(NameOf(Language))
                    ChangeLanguage()
                End If
            End Set
        End Property

        Private _ThemeLight As Boolean
        Public Property ThemeLight As Boolean
            Get
                Return _ThemeLight
            End Get
            Set(value As Boolean)
                If _ThemeLight <> value Then
                    _ThemeLight = value
                    NotifyOfPropertyChange(NameOf(ThemeLight))
                    ChangeUITheme(value)
                End If
            End Set
        End Property

        Private Shared Sub ChangeLanguage()
            ' Restarts only once the main window is loaded. Before that, or when any link in the
            ' chain is Nothing, the new language is just stored.
            If VM?.View?.MainWindow?.IsLoaded Then
                ' Order matters: pending work runs first, then a new instance of the same
                ' executable starts, then this one shuts down, so both processes briefly exist.
                JobBeforeClosing()
                Process.Start(Environment.ProcessPath)
                VM.View.Shutdown()
            End If
        End Sub

        ''' <summary>
        ''' Async Sub, so the setter returns before the theme changes. After the short delay the
        ''' rest runs as a later continuation, and the caller cannot observe its exceptions.
        ''' </summary>
        Private Shared Async Sub ChangeUITheme(light As Boolean)
            Dim app As System.Windows.Application = VM.View

            Await Task.Delay(10)

            Dim uri As Uri

            ' True selects Themes/Light.xaml and False selects Themes/Dark.xaml, both resolved
            ' relative to the application.
            If light Then
                uri = New Uri("Themes/Light.xaml", UriKind.Relative)
            Else
                uri = New Uri("Themes/Dark.xaml", UriKind.Relative)
            End If

            Dim newThemeResDic = New ResourceDictionary With {
                    .Source = uri
                                       }

            ' Removes the application's current resources before merging in the chosen theme
            ' dictionary.
            app.Resources.Clear()
            app.Resources.MergedDictionaries.Add(newThemeResDic)
        End Sub

        Private _WinState As WindowState
        Public Property WinState As WindowState
            Get
                Return _WinState
            End Get
            Set(value As WindowState)
                If _WinState <> value Then
                    _WinState = value
                    NotifyOfPropertyChange(NameOf(WinState))
                    ChangeState(value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Does nothing when no application is reachable through VM.
        ''' </summary>
        Private Shared Sub ChangeState(winState As WindowState)
            Dim app As System.Windows.Application = VM?.View

            If app IsNot Nothing Then
                app.MainWindow.WindowState = winState
            End If
        End Sub

        ''' <summary>
        ''' This is a System.Drawing.Rectangle, so the bounds are integers. A new settings file places an
        ''' ordinary window.
        ''' </summary>
        Public Property WinBounds As Rectangle = New Rectangle(100, 100, 1000, 650)

    End Class
End Namespace
