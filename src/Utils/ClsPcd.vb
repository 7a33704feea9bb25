' Plain data holders around the PCDLRN automation objects. ClsPcd keeps the application,
' part-program and command references plus a list of PcdCmd entries, and each entry pairs a
' command with its type, IDs, index, and feature and datum names. PcdFeatures and Feature group
' feature names with reference IDs.
Imports System.ComponentModel
Imports System
Imports PCDLRN


Namespace Utils
Public Class PcdFeatures
    Public FeatName As String
    Public RefId As List(Of String) = New List(Of String)()
End Class

Public Class Feature
    Public Feat As BindingList(Of PcdFeatures) = New BindingList(Of PcdFeatures)()
End Class

Public Class ClsPcd
    Public Property App() As PCDLRN.Application
    Public Property Part() As PCDLRN.PartProgram
    Public Property Parts() As PCDLRN.PartPrograms
    Public Property Cmds() As PCDLRN.Commands
    Public Property Cmd() As PCDLRN.Command
    Public Property DimCmd() As PCDLRN.DimensionCmd
    Public Property Command() As List(Of PcdCmd) = New List(Of PcdCmd)()
End Class

Public Class PcdCmd
    Public Property Cmd() As PCDLRN.Command
    Public Property Type() As PCDLRN.OBTYPE
    Public Property ID() As String
    Public Property Symbol() As String
    Public Property Index() As Integer
    Public Property UIDHi() As Integer
    Public Property UIDLo() As Integer
    ''' <summary>
    ''' Unlike RefId and Command, these lists start as Nothing until they are assigned.
    ''' </summary>
    Public Property Feats() As List(Of String)
    Public Property Datums() As List(Of String)

    Public Overrides Function ToString() As String
        Return String.Format("{0} - {1} - {2}", Type, ID, Index)
    End Function
End Class
End Namespace
