' Defines row models for source and target lists, plus a plain trace record. ClsSource and
' ClsTarget raise change notification only for IsItemSelected, so views bound to their other
' properties do not refresh when those are set after binding. ToString supplies the text list
' controls show when no item template is given.
Imports TraceConfig.Utils

Namespace Models

    Public Class ClsSource
       	Inherits PropertyChangedBase

	    Private _IsItemSelected As Boolean
	    Public Property Dimension As String
	    Public Property Feature As String
	    Public Property Symbol As String
	    Public Property Datum As String
	    Public Property UidHi As Integer
	    Public Property UidLo As Integer

        ''' <summary>
        ''' The setter does not compare first, so assigning the current value still raises
        ''' PropertyChanged.
        ''' </summary>
        Public Property IsItemSelected As Boolean
            Get
    			Return _IsItemSelected
            End Get
            Set(value As Boolean)
                _IsItemSelected = value
                NotifyOfPropertyChange(NameOf(IsItemSelected))
            End Set
        End Property

    	Public Overrides Function ToString() As String
            ' Example: Dimension "D1" and Feature "F2" give "D1; F2"; a property left as Nothing
            ' appears as empty text.
            Return $"{Me.Dimension}; {Me.Feature}"
	    End Function
    End Class

    Public Class ClsTarget
	    Inherits PropertyChangedBase

	    Private _IsItemSelected As Boolean
	    Public Property Dimension As String
	    Public Property Symbol As String
	    Public Property Msg As String
	    Public Property KName As String
	    Public Property KValue As String
	    Public Property UidHi As Integer
	    Public Property UidLo As Integer

	    ''' <summary>
	    ''' Behaves like the ClsSource version: it notifies on every assignment, even when the value
	    ''' is unchanged.
	    ''' </summary>
	    Public Property IsItemSelected As Boolean
	        Get
    			Return _IsItemSelected
	        End Get
	        Set(value As Boolean)
                _IsItemSelected = value
                NotifyOfPropertyChange(NameOf(IsItemSelected))
	        End Set
	    End Property

	    Public Overrides Function ToString() As String
    		' Example: Dimension "D1", KName "K" and KValue "V" give "D1; K; V".
    		Return $"{Dimension}; {KName}; {KValue}"
	    End Function
    End Class

    ''' <summary>
    ''' Does not derive from PropertyChangedBase, so bound views do not see edits made after
    ''' binding.
    ''' </summary>
    Public Class Trace
        Public Property Msg As String
        Public Property KName As String
        Public Property KValue As String

        Public Overrides Function ToString() As String
            Return $"{KName} - {KValue}"
        End Function
    End Class

End Namespace
