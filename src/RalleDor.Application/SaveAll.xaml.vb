Imports System.Windows.Media
Imports RalleDor.DataModel
Imports RalleDor.UI

''' <summary>
''' This lists the given documents with checkboxes and saves the ticked ones when the window closes.
''' </summary>
Public Class SaveAll

    Private m_objDocList As List(Of UDContainer)

    Public Sub New(ByVal objDocList As List(Of UDContainer))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DataContext = Me
        Owner = System.Windows.Application.Current.MainWindow
        m_objDocList = objDocList

    End Sub

    ''' <summary>
    ''' This runs on every close, whether from the Save button or the window frame, so ticked
    ''' documents are saved either way.
    ''' </summary>
    Private Sub SaveAll_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        For Each ctlDoc As ctlDocumentListViewItemTicked In spDocuments.Children
            If ctlDoc.IsChecked = False Then
                'Mark non checked documents for not being saved
                SetVisibility(ctlDoc, False, True)
            End If
        Next

        'Handle saving here
        BusyIndicator.ShowBusyIndicator(True, "Saving", Nothing)
        For Each ctlDoc As ctlDocumentListViewItemTicked In spDocuments.Children
            If ctlDoc.IsChecked = True Then
                'Change the document depending on what is being saved
                ctlDoc.IsSelected = True
                If objUDocHandler.Save(ctlDoc.objDoc, False) = True Then
                    'This variant of the function triggers the doc to be highlighted in the
                    'recents
                    objRecentDocuments.DocumentSaved(objSelectedUDoc)
                End If
                'The routine sets the flag so unselect the document again
                ctlDoc.IsSelected = False
            End If
        Next
        BusyIndicator.ShowBusyIndicator(False, "", Nothing)

    End Sub

    Private Sub SaveAll_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        For Each objUDoc As UDContainer In m_objDocList
            ' The quick start guide is never offered for saving.
            If objUDoc.FilePath = szQuickStartGuide Then Continue For
            Dim ctlDoc As ctlDocumentListViewItemTicked = New ctlDocumentListViewItemTicked(objUDoc)
            ctlDoc.Foreground = New SolidColorBrush(Colors.Black)
            spDocuments.Children.Add(ctlDoc)
        Next
    End Sub

    Public ReadOnly Property Theme() As clsTheme
        Get
            Return objTheme
        End Get
    End Property

    ''' <summary>
    ''' Saving happens in SaveAll_Closing, so this button only closes the window.
    ''' </summary>
    Private Sub btSave_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btSave.Click
        Me.Close()
    End Sub
End Class
