' Wraps the inner button btMain as a reusable control. Text, IsDefault and IsCancel read and write
' straight through to it, and its Click is re-raised as this control's own Click with the
' GelButton as sender. Theme is only stored here.
Imports System.Windows
Imports RalleDor.DataModel

Partial Public Class GelButton

#Region "Properties"

   Public Property Text() As String
      Get
         ' CType converts the Content object to String, so content that is neither a string nor
         ' convertible to one throws InvalidCastException.
         Return CType(btMain.Content, String)
      End Get
      Set(ByVal value As String)
         btMain.Content = value
      End Set
   End Property

   Public Property IsDefault() As Boolean
      Get
         Return btMain.IsDefault
      End Get
      Set(ByVal value As Boolean)
         btMain.IsDefault = value
      End Set
   End Property

   Public Property IsCancel() As Boolean
      Get
         Return btMain.IsCancel
      End Get
      Set(ByVal value As Boolean)
         btMain.IsCancel = value
      End Set
   End Property
#End Region

#Region "Event handlers"

   Public Event Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

   Private Sub btMain_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btMain.Click
      RaiseEvent Click(Me, e)
   End Sub

#End Region

#Region "Private variables"

   Dim _Theme As clsTheme

   Public Property Theme() As clsTheme
      Get
         Return _Theme
      End Get
      Set(ByVal value As clsTheme)
         _Theme = value
      End Set
   End Property

#End Region

End Class
