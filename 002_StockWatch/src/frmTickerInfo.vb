''' <summary>
''' Looks up companies that match SearchString through a web service and shows them by ticker. The
''' first activation calls the service, splits the reply into records and fields, and fills the
''' combo box and two hashtables keyed by ticker. Choosing a ticker then shows its company name and
''' description from those tables. SearchString must be set before the form is first activated.
''' </summary>
Public Class frmTickerInfo

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_CompanyNames = New System.Collections.Hashtable
        m_Descriptions = New System.Collections.Hashtable
    End Sub

    Private m_searchString As String
    Private m_CompanyNames As System.Collections.Hashtable
    Private m_Descriptions As System.Collections.Hashtable
    Public Property SearchString() As String
        Get
            Return m_searchString
        End Get
        Set(ByVal value As String)
            m_searchString = value
        End Set
    End Property
    Private Sub frmTickerInfo_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        ' A Static local in an instance method is kept per form instance, so the lookup runs only
        ' on this form's first activation.
        Static already_activated As Boolean

        Dim records As String()
        Dim i, ub, lb As Integer

        Try
            If already_activated Then Exit Sub

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim sv1 As New getCompanyInfoLink.Service1

            ' The search text is wrapped in % on both sides, and the reply holds records separated
            ' by "%%%", whose fields are separated by "###".
            records = Split(sv1.getCompanyInfo("%" & m_searchString & "%", "12345"), "%%%")
            lb = records.GetLowerBound(0)
            ub = records.GetUpperBound(0)

            cbTickers.Items.Clear()

            For i = lb To ub
                Dim fields() As String
                fields = Split(records(i), "###")
                ' A record needs more than one field to count, so empty pieces, such as one after
                ' a trailing separator, are skipped.
                If fields.Length > 1 Then
                    cbTickers.Items.Add(fields(0))
                    ' Hashtable.Add throws on a repeated ticker, which sends control to the Catch
                    ' block, and that block empties the list.
                    m_CompanyNames.Add(fields(0), fields(1))
                    m_Descriptions.Add(fields(0), fields(3) & (Chr(13) + Chr(10)) & "Address: " & fields(4))
                End If
            Next
            If cbTickers.Items.Count > 0 Then
                ' Setting SelectedIndex raises SelectedIndexChanged, which fills the name label
                ' and description for the first ticker.
                cbTickers.SelectedIndex = 0
            Else
                lblName.Text = String.Empty
                txtDescription.Text = String.Empty
            End If
            sv1 = Nothing
        Catch ex As Exception
            cbTickers.Items.Clear()
            m_CompanyNames.Clear()
            m_Descriptions.Clear()
            txtDescription.Text = "Sorry, information is not available." & Chr(13) & Chr(10) & ex.Message
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            ' The flag is set even after a failure, so later activations neither retry the service
            ' nor overwrite the error text.
            already_activated = True
        End Try
    End Sub

    Private Sub cbTickers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTickers.SelectedIndexChanged
        ' The combo items are the same ticker strings used as hashtable keys, so the lookup finds
        ' the entries added during activation.
        lblName.Text = m_CompanyNames.Item(cbTickers.Items.Item(cbTickers.SelectedIndex))
        txtDescription.Text = m_Descriptions.Item(cbTickers.Items.Item(cbTickers.SelectedIndex))
    End Sub
End Class
