Imports System.Xml
Imports System.IO

Public Class frmWebConnect

    'Variable Declarations
    Dim client As ServiceReference.contentwebconnectSoapClient = New ServiceReference.contentwebconnectSoapClient 'Webservice Class
    Dim dtSearch As New DataTable
    Dim userAuthenticated As Boolean
    Dim siteAddress As String = My.Settings.Item("SiteAddress").ToString 'Content Site Address
    Dim exeWorkingDir As String = Environment.CurrentDirectory 'Application WorkingPath
    Dim cmdArgs() As String 'Incoming Command Line arguments array
    Dim hasCmdParams As Boolean
    Dim xmlFileName As String 'Local variable stores xml import filename for AutoCad
    Dim tempFile As String 'Local Variable to store Temp File
    Dim downLoadList As New ArrayList 'Not currently used
    Dim dtDownload As New DataTable 'Datatable that temporarily holds selected items
    Dim dtTemp As New DataTable 'Datatable uses as a cache between different datatables
    Dim isMetric As Boolean 'Incoming Command line argument flag for metric
    Dim searchModelType As String = String.Empty 'Variable that stores searchModelType
    Dim searchModelDimType As String = String.Empty 'Variable store searchModelDimenionType
    Dim searchModelDescription As String = String.Empty 'Variable store searchModelDescription
    Dim searchModelManufacturer As String = String.Empty 'Variable store searchModelManfacturer
    Dim searchKeywords As String = String.Empty 'Variable store searchKeywords
    Dim searchMatchNumber As Integer = 0 'Variable store searchMatchNumber
    Dim searchModelFileExtension As String = String.Empty 'Variable store searchModelFileExtension
    Dim searchpluralSingularKeyword As String = String.Empty 'Variable store searchPluarlSingularKeyword
    Dim searchResultsCount As Integer 'Store informational message about search
    Dim downLoadSearch As Integer = 0 'Store informational message about search
    Dim cachedSearchLabel As String 'Store informational message about search
    Dim searchClicked As Boolean 'Variable to stop double search
    Dim downLoadTrue As Boolean 'Variable to ensure the windowDoesn't stay open after a download
    Dim cacheImages As Boolean = True 'variable to stop or start image caching

#Region " Enums "
    Enum ContentOperation
        DownloadContent = 0
        CreatePackage = 1
        InstallPackage = 2
    End Enum
#End Region

#Region " Form Load Event "
    'Form Load Event that starts the logic
    Private Sub frmWebConnect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblUserInfo.Visible = False 'Search issued message
        ProgressBar1.Visible = False 'Search marquee progress bar

        cmdArgs = Environment.GetCommandLineArgs() 'Get the incoming command line parameters if any

        If cmdArgs.Length > 1 Then ' If more than one argument exists then continue

            If cmdArgs.FirstOrDefault(Function(x) x.StartsWith("-xml=")) IsNot Nothing Then
                'Check if the incoming arguments contained the required "-xml=" parameter and store the filename if it exists
                xmlFileName = cmdArgs.First(Function(x) x.StartsWith("-xml=")).Replace("-xml=", "")
                hasCmdParams = True
            Else
                hasCmdParams = False : MessageBox.Show("Incorrect Parameters", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Close() : Exit Sub
            End If

            If cmdArgs.FirstOrDefault(Function(x) x.StartsWith("-metric")) IsNot Nothing Then
                'Check if the incoming parameters contain metric and store the isMetric variable accordingly
                isMetric = True
            Else
                isMetric = False
            End If
        Else
            MessageBox.Show("Missing Parameters", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error) 'Error message if no params are present
            Me.Close() : Exit Sub 'Exit the application
        End If

        'Variable Declarations
        Dim dtKeywords As New DataTable
        Dim nextNewRow As DataRow
        Dim sc As New AutoCompleteStringCollection
        Dim toolTip1 As New ToolTip
        Dim i As Integer

#Region "First Search Load"
        Try
            'Set the tooltip for the search button to be ready when it does go active
            toolTip1.SetToolTip(Me.btnSearch, "Click to Search for Models")

            dtKeywords = client.getSearchKeywords() 'Call the webservice and grab the keywords for cache purposes

            'Below are the datatables that are used to populate the manufacturer list combox
            Dim dtManufacturer As New DataTable

            dtManufacturer = client.getSearchManufacturers() 'Call the webservice and get the Manufacturer list to be displayed in the combobox

            nextNewRow = dtManufacturer.NewRow() 'Insert a blank row at index 0 to represent search with no manufacturer

            nextNewRow.Item("ManufacturerName") = "<Any>" 'Set the user friendly text to <Any>
            nextNewRow.Item("ManufacturerID") = DBNull.Value  'set the actual value to DBNull.Value
            dtManufacturer.Rows.InsertAt(nextNewRow, 0) 'Insert the row at 0 index

            cmbManufacturer.DataSource = dtManufacturer 'Set the manufacturer datatable as the data source for the combobox
            cmbManufacturer.DisplayMember = "ManufacturerName" 'Set the display member, handled differently from the other combo boxes

            For i = 0 To dtKeywords.Rows.Count - 1 'For each row in the datatable containing the keywords, add it to the autocomplete source
                sc.Add(dtKeywords.Rows(i).Item("keyword").ToString()) 'Casting for each item, and the assignment to a string format
            Next

            txtKeywords.AutoCompleteCustomSource = sc 'Set the string collection into the autoCompsource custom source
            txtKeywords.Text = String.Empty 'Set the txtKeywords to string.empty
            lblResultsInfo.Text = String.Empty 'Set the lblresultsinfo text to string.empty
            lstDownLoadList.Columns.Add("Download List").Width = 300 'Add a column and a predefined width to the download listview
            DataRepeater1.Visible = False 'Set the image repeater visibleProperty to False initially

            BackgroundWorker4.RunWorkerAsync() 'Run the Background worker and grab the images
            While BackgroundWorker4.IsBusy()
                Application.DoEvents() 'Forces immediate page update
            End While

            DataRepeater1.DataSource = dtSearch 'Add the datasource for the repeater
            searchResultsCount = dtSearch.Rows.Count ' record the resultscount
            DataRepeater1.Visible = True 'Set the page to visible
            lblResultsInfo.Text = "Displaying Latest Available Content" 'Provide feedback for search about what is display in the bottom right of the form
        Catch ex As Exception
            btnSearch.Enabled = False 'Disable search button
            btnDownload.Enabled = False 'Disable download button
            btnCreatePackage.Enabled = False 'Disable Create package button
            cmbManufacturer.Enabled = False 'Disable manufacturer combo box
            txtKeywords.Enabled = False 'Disable keyword text box
            DataRepeater1.Enabled = False 'Disable paging for image repeater
            rdbAll.Enabled = False 'Disable all radio buttons
            rdbLevel1.Enabled = False
            rdbLevel2.Enabled = False
            rdbLevel3.Enabled = False
            lblResultsInfo.Text = "Content download features require an active internet connection" 'Provide information about why the form is disabled
        End Try
#End Region
    End Sub
#End Region

#Region " Form Disposed "
    Private Sub frmWebConnect_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
    End Sub
#End Region

#Region " FormClosed "
    'FileCleanUp
    'Description: If no download took place, an xml file with an aborted status is written before the form is unloaded.
    'All form unloading specific code will go here.
    Private Sub frmWebConnect_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'Check whether a download took place and the xml filename was passed in
        If Not downLoadTrue And hasCmdParams = True Then
            'Declare an xml text writer to write the contents of the xmlFile and begin with an abort status code
            Dim xmlTemp As New XmlTextWriter(exeWorkingDir & "\" & xmlFileName, System.Text.Encoding.UTF8)

            xmlTemp.Formatting = Formatting.Indented 'Write the file in an indented format consistent with previous implementations
            xmlTemp.WriteStartDocument() 'Write start of the document
            xmlTemp.WriteStartElement("import") 'Write the start of the element import
            xmlTemp.WriteStartElement("object") 'Begin writing the element object as per the docs
            xmlTemp.WriteAttributeString("id", "Download1") 'Write the id attribute for the status element
            xmlTemp.WriteAttributeString("status", "aborted") 'Write the downloadaborted status
            xmlTemp.WriteEndElement()
            xmlTemp.WriteEndElement()
            xmlTemp.WriteEndDocument()
            xmlTemp.Close()
        End If
    End Sub
#End Region

#Region " SearchMethods "
    Public Sub getSearchResults()
        'just going to save all of the images from a search...keep in mind the image locations are relative so the dataset
        'image path will need to be manipulated slightly
        Dim path As String = exeWorkingDir & "/WebconnectImages/"
        Dim filename As String
        Dim webAddress As Uri
        Dim wb As New System.Net.WebClient
        Dim filePath As String
        Try
            dtSearch = client.getSearchResults(searchModelType, searchModelDimType, searchModelDescription, searchModelManufacturer, searchKeywords, searchMatchNumber, searchModelFileExtension, searchpluralSingularKeyword)            'Cache the images here too
            If cacheImages = True Then
                If Not Directory.Exists(path) Then
                    Directory.CreateDirectory(path)
                End If

                For i As Integer = 0 To dtSearch.Rows.Count - 1
                    filePath = siteAddress & dtSearch.Rows(i).Item("ModelImageFileName").ToString()
                    filename = filePath.Substring(filePath.LastIndexOf("/"))
                    webAddress = New Uri(filePath)

                    If Not File.Exists(path & filename) Then
                        wb.DownloadFile(webAddress, path & filename)
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " LatestResults "
    Public Sub getLatestResults()
        'just going to save all of the images from a search...keep in mind the image locations are relative so the dataset
        'image path will need to be manipulated slightly
        Dim path As String = exeWorkingDir & "/WebconnectImages/"
        Dim filename As String
        Dim webAddress As Uri
        Dim wb As New System.Net.WebClient
        Dim filePath As String
        Try
            dtSearch = client.getlatestResults()
            If cacheImages = True Then
                If Not Directory.Exists(path) Then
                    Directory.CreateDirectory(path)
                End If

                For i As Integer = 0 To dtSearch.Rows.Count - 1
                    filePath = siteAddress & dtSearch.Rows(i).Item("ModelImageFileName").ToString()
                    filename = filePath.Substring(filePath.LastIndexOf("/"))
                    webAddress = New Uri(filePath)

                    If Not File.Exists(path & filename) Then
                        wb.DownloadFile(webAddress, path & filename)
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " Demo Startup Content "
    Public Sub getDemoContent()
        'just going to save all of the images from a search...keep in mind the image locations are relative so the dataset
        'image path will need to be manipulated slightly
        Dim path As String = exeWorkingDir & "/WebconnectImages/"
        Dim filename As String
        Dim webAddress As Uri
        Dim wb As New System.Net.WebClient
        Dim filePath As String
        Try
            dtSearch = client.getDemoModels()
            If cacheImages = True Then
                If Not Directory.Exists(path) Then
                    Directory.CreateDirectory(path)
                End If

                For i As Integer = 0 To dtSearch.Rows.Count - 1
                    filePath = siteAddress & dtSearch.Rows(i).Item("ModelImageFileName").ToString()
                    filename = filePath.Substring(filePath.LastIndexOf("/"))
                    webAddress = New Uri(filePath)

                    If Not File.Exists(path & filename) Then
                        wb.DownloadFile(webAddress, path & filename)
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " BackGroundWorker1 "
    'Search for content that gets called when a user inputs search criteria
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) _
    Handles BackgroundWorker1.DoWork
        getSearchResults()
    End Sub
#End Region

#Region " BackGroundWorker4 "
    'Search for content that gets called when the form is loaded to display the latest uploaded content
    Private Sub BackgroundWorker4_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) _
    Handles BackgroundWorker4.DoWork
        getLatestResults()
    End Sub
#End Region

#Region " BackgroundWorker5 "
    'Search for the demo content
    Private Sub BackgroundWorker5_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) _
    Handles BackgroundWorker5.DoWork
        getDemoContent()
    End Sub
#End Region

#Region " btnSearch.Click "
    'Second Search Iteration that sets values and creates the imagerepeater if necessary
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        If searchClicked = True Then 'Check to make sure is user accidentally clicks search more than once to exit and not stack the searches
            Exit Sub
        Else
            searchClicked = True 'Set the variable to true
        End If

        lblUserInfo.Visible = True 'Set the user feedback message to visible
        ProgressBar1.Visible = True 'Set the progress bar to run in marquee mode

        searchModelType = String.Empty
        searchModelDimType = String.Empty
        searchModelDescription = String.Empty
        searchModelManufacturer = String.Empty
        searchKeywords = String.Empty
        searchMatchNumber = 0
        searchModelFileExtension = String.Empty
        searchpluralSingularKeyword = String.Empty
        btnBack.Visible = False
        downLoadSearch = 0

        If txtKeywords.Text = String.Empty And (cmbManufacturer.Text = String.Empty Or cmbManufacturer.Text = "<Any>") Then 'Do not allow searching for nothing
            searchClicked = False : lblUserInfo.Visible = False : ProgressBar1.Visible = False 'No search runs, so the next click may search
            txtKeywords.Focus() : MessageBox.Show("Please Enter Search Criteria", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information) : Exit Sub
        Else
            lblResultsInfo.Text = String.Empty 'Set the label to empty string prior to the search
        End If

        'Control the radio buttons for level. 

        If rdbLevel1.Checked = True Then
            searchModelType = "Level1"
        ElseIf rdbLevel2.Checked = True Then
            searchModelType = "Level2"
        ElseIf rdbLevel3.Checked = True Then
            searchModelType = "Level3"
        Else : searchModelType = String.Empty
        End If

        If rbUnitsMetric.Checked Then
            searchModelDimType = "Metric"
        ElseIf rbUnitsImperial.Checked Then
            searchModelDimType = "Imperial"
        End If


        'Control the manufacturer search criteria
        If cmbManufacturer.Text.Equals("<Any>") Then
            searchModelManufacturer = String.Empty
        Else
            searchModelManufacturer = cmbManufacturer.Text.Trim()
        End If


        'Control the Keywords Search Criteria
        If txtKeywords.Text.Equals(String.Empty) = False Then
            searchKeywords = txtKeywords.Text.Trim()

            If searchKeywords.Contains(",") Then 'Single entry = one keyword, anything with a comma is multiple keywords
                searchKeywords = searchKeywords.Replace(", ", ",")
                searchMatchNumber = searchKeywords.Split(","c).Length 'Cache the number for the stored procedure match or operation
            Else
                searchMatchNumber = 1 'Set the match variable to bypass finding commas when only a single term is issued
            End If

        End If

        'Control the pluralSingularKeyword Search
        If txtKeywords.Text.ToLower.EndsWith("s") Then
            searchpluralSingularKeyword = txtKeywords.Text.Remove(txtKeywords.Text.Length - 1)
        ElseIf Not txtKeywords.Text.ToLower.EndsWith("s") Then
            searchpluralSingularKeyword = txtKeywords.Text & "s"
        End If

        'Set the DataView to take the appropriate search variable
        searchModelDescription = searchKeywords

        'Set the repeater visibility property to false at the beginning of the search
        DataRepeater1.Visible = False

        BackgroundWorker1.RunWorkerAsync() 'Run the background worker
        While BackgroundWorker1.IsBusy()
            Application.DoEvents() 'Forces the userinterface to updated immediately
        End While

        DataRepeater1.DataSource = dtSearch 'Set the data repeater control to use the appropriate datatable

        searchResultsCount = dtSearch.Rows.Count

        'Code Below will determine the proper number of results
        DataRepeater1.Visible = True 'Set the repeater control to visible

        If searchResultsCount = 0 Then 'If the results count is zero, display the message
            cachedSearchLabel = "Your search returned 0 results"
            MessageBox.Show("Your Search Returned no Results", "Information", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ElseIf searchResultsCount = 1 Then
            cachedSearchLabel = "Your search returned 1 result"
        Else
            cachedSearchLabel = "Your search returned " & searchResultsCount & " results"
        End If

        lblResultsInfo.Text = cachedSearchLabel
        searchClicked = False 'Set the searchClicked flag to trap double searching to false again
        lblUserInfo.Visible = False 'Set the user feedback message to false
        ProgressBar1.Visible = False 'Set the progress bar value to false
    End Sub
#End Region

#Region "DrawItem"
    'This event trap draws each repeater item after all the stuff has loaded up
    Private Sub DataRepeater1_DrawItem(ByVal sender As System.Object, ByVal e As Microsoft.VisualBasic.PowerPacks.DataRepeaterItemEventArgs) Handles DataRepeater1.DrawItem
        Dim itemIndex As Integer 'variableDeclaration of index
        Dim imgLocation As String ' holds webImagelcoation
        Dim imgCacheLocation As String 'location of image on hard disk
        Dim newPictureLocation As Point 'new point location dimension of picturebox
        Dim pbox As PictureBox 'pictureBox Object
        itemIndex = e.DataRepeaterItem.ItemIndex 'set index

        imgLocation = dtSearch.Rows(itemIndex).Item("ModelImageFileName").ToString()
        imgCacheLocation = exeWorkingDir & "/WebconnectImages/" & imgLocation.Substring(imgLocation.LastIndexOf("/"))
        pbox = CType(e.DataRepeaterItem.Controls("PictureBox1"), PictureBox)

        e.DataRepeaterItem.Controls("lblModelID").Text = dtSearch.Rows(itemIndex).Item("ModelID").ToString()
        e.DataRepeaterItem.Controls("lblModelDescription").Text = dtSearch.Rows(itemIndex).Item("ModelDescription").ToString()
        e.DataRepeaterItem.Controls("lblManufacturerInfo").Text = dtSearch.Rows(itemIndex).Item("ManufacturerName").ToString()
        e.DataRepeaterItem.Controls("lblUpdatedInfo").Text = dtSearch.Rows(itemIndex).Item("ModelUpdated").ToString()
        e.DataRepeaterItem.Controls("lblModelTypeInfo").Text = dtSearch.Rows(itemIndex).Item("ModelTypeDescription").ToString()
        e.DataRepeaterItem.Controls("lblUnitsInfo").Text = dtSearch.Rows(itemIndex).Item("ModelDimensionTypeName").ToString()
        e.DataRepeaterItem.Controls("lblNoOfItemsInfo").Text = dtSearch.Rows(itemIndex).Item("ModelNoItems").ToString()

        ' Controls the image source location. Either a web location or a local file location
        If cacheImages = True Then
            If Not File.Exists(imgCacheLocation) Then
                pbox.ImageLocation = siteAddress & dtSearch.Rows(itemIndex).Item("ModelImageFileName").ToString
            Else
                pbox.ImageLocation = imgCacheLocation
            End If
        Else
            pbox.ImageLocation = siteAddress & dtSearch.Rows(itemIndex).Item("ModelImageFileName").ToString
        End If

        pbox.Width = CInt(dtSearch.Rows(itemIndex).Item("imgWidth"))
        pbox.Height = CInt(dtSearch.Rows(itemIndex).Item("imgHeight"))
        newPictureLocation.X = CInt((90 - pbox.Width) / 2 + 439) 'Set the new point dynamically based on size/max size for position
        newPictureLocation.Y = CInt((90 - pbox.Height) / 2 + 13) 'Set the new point dynamically based on size/max size for position

        pbox.Location = newPictureLocation 'Set the new pictureBoxLocation
    End Sub
#End Region

#Region "btnDownload_click"
    Private Sub btnDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownload.Click
        DownloadWebContent(ContentOperation.DownloadContent)
    End Sub
#End Region

#Region "btnCreatePackage_Click"
    Private Sub btnCreatePackage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreatePackage.Click
        DownloadWebContent(ContentOperation.CreatePackage)
    End Sub
#End Region

#Region "Install Package"
    Private Sub btnInstallPackage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstallPackage.Click
        DownloadWebContent(ContentOperation.InstallPackage)
    End Sub
#End Region

#Region " removeTempDocs "
    Public Sub removeTempDocs()
        client.removeTempDocs(tempFile)
    End Sub
#End Region

#Region " Download"
    Public Function DownloadWebContent(ByVal operation As ContentOperation) As Boolean
        If Me.lstDownLoadList.Items.Count = 0 And operation <> ContentOperation.InstallPackage Then
            MessageBox.Show("No Content Selected for Download", "No Selection", MessageBoxButtons.OK, MessageBoxIcon.Information) : Return False
        End If

        Dim downLoadCount As Integer 'Total Number of items for the progress bar when downloading
        Dim downlaodFileText As String 'String will contain the progress message text displayed during download
        Dim modelDocFilePath As String 'Variable to store the Model Docs File Directory
        Dim modelFileName As String 'Variable to store the model file name
        Dim k As Integer 'Integer used to the download loop
        Dim downloadedCount As Integer = 0 'Integer stores the count number of downloaded files
        Dim webDocName As String 'webDoc location
        Dim webImportOriginalFileName As String 'webImportFileName stored on the local machine
        Dim webImportFileCachedName As String 'this is the GUID concatendated filename from the CDN
        Dim webImageFile As String 'WebImageFile Web Location
        Dim modelDescription As String 'String containing the user friendly model descriptions for notifications to the user
        Dim webImportFileDateSubmitted As String 'Variable to store the dateSubmitted
        Dim modelType As String ' Stores the variable for the model type
        Dim webImportUserName As String 'Variabel to store the UserName
        Dim modelID As String 'Variable to store the ModelID
        Dim webImageFileOriginalFileName As String 'Variable to store the WebImageFileOriginalFileName
        Dim webModelDefaultPath As String 'Variable to store the lead directory path of the user submitted model

#Region "Install Package"
        If operation = ContentOperation.InstallPackage Then
            Dim ofd As New OpenFileDialog
            ofd.Filter = "ipk files (*.ipk)|*.ipk"
            Dim tempPath As String = exeWorkingDir & "/" & Guid.NewGuid.ToString & "/"


            If ofd.ShowDialog() = DialogResult.OK Then
                Try
                    If Not Directory.Exists(tempPath) Then
                        Dim di As DirectoryInfo = Directory.CreateDirectory(tempPath)
                        If di.Exists = True Then
                            MessageBox.Show("Directory Exists", "Exists", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            MessageBox.Show("Directory does not Exist", "Not found", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If
                    IO.Compression.ZipFile.ExtractToDirectory(ofd.FileName, tempPath)

                    For Each file As String In System.IO.Directory.GetFiles(tempPath)
                        If System.IO.Path.GetExtension(file).ToLower = ".xml" Then
                            System.IO.File.Copy(file, exeWorkingDir & "/" & xmlFileName, True)
                        Else
                            System.IO.File.Copy(file, exeWorkingDir & "/" & System.IO.Path.GetFileName(file), True)
                        End If
                    Next
                Catch ex As Exception
                    MessageBox.Show("Error Installing Package", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False 'Nothing was installed: the form stays open, and closing it writes the aborted status
                Finally
                    If Directory.Exists(tempPath) Then
                        Directory.Delete(tempPath, True)
                    End If
                End Try
            Else
                Return False
            End If

            downLoadTrue = True
            Me.Close()
            Exit Function
        End If
#End Region

        Dim modelImage As String = String.Empty
        Dim webDocLocation As String = String.Empty

        downlaodFileText = "The following model files have been downloaded" & System.Environment.NewLine & System.Environment.NewLine
        Dim fileWriter As XmlTextWriter = New XmlTextWriter(exeWorkingDir & "\" & xmlFileName, System.Text.Encoding.UTF8) 'Declare a text writter

        webDocLocation = String.Empty
        webModelDefaultPath = String.Empty

        Dim filesCreated As New List(Of String) 'Declare a list to store file names created as part of the download

        pbar.Visible = True 'Set the progress bar to visible
        pbar.Minimum = 1 'Set the minimum value
        pbar.Maximum = (Me.lstDownLoadList.Items.Count * 2) 'Set the maximum to the count of items being processed * 2
        pbar.Value = 1 'Set the incremental value for the progress bar
        pbar.Step = 1 'The stepper for the progress bar

        fileWriter.Formatting = System.Xml.Formatting.Indented 'Set the formatting to indented
        fileWriter.WriteStartDocument() 'Write the start of the document
        fileWriter.WriteStartElement("import") 'Declare the root import element

        downLoadCount = dtDownload.Rows.Count - 1 'Returns the number of items to be downloaded for the progress bar

        'Download the web files into the working directory
        For k = 0 To downLoadCount

            If downLoadCount = 1 Then
                pbar.PerformStep()
            End If

            Try
                Dim isITMDownloaded As Boolean = False

                'First Set all of the appropriate web file and image locations and the associated model information
                modelDescription = dtDownload.Rows(k)("ModelDescription")
                webModelDefaultPath = dtDownload.Rows(k)("ModelDefaultPath")
                modelFileName = dtDownload.Rows(k)("ModelFileName").ToString.Remove(0, dtDownload.Rows(k)("ModelFileName").LastIndexOf("/") + 1)
                webImportFileDateSubmitted = dtDownload.Rows(k)("DateSubmitted")
                webImportUserName = dtDownload.Rows(k)("Username")
                modelType = dtDownload.Rows(k)("ModelType")
                modelImage = dtDownload.Rows(k)("ModelImageFileName").ToString.Remove(0, dtDownload.Rows(k)("ModelImageFileName").LastIndexOf("/") + 1)
                webImportOriginalFileName = dtDownload.Rows(k)("ModelOriginalFileName")
                webImageFileOriginalFileName = dtDownload.Rows(k)("ModelImageOriginalFileName")
                modelID = dtDownload.Rows(k)("ModelID")
                webDocLocation = dtDownload.Rows(k)("ModelDocs")
                webImportFileCachedName = siteAddress & dtDownload.Rows(k)("ModelFileName")
                webImageFile = siteAddress & "Models/" & modelType & "/Images/" & modelImage

                'Initialize the progress bar after setting the values
                pbar.PerformStep()

                'Start the wait cursor here
                Me.Cursor = Cursors.WaitCursor

                If (Download(webImportFileCachedName, exeWorkingDir, "File") = True And Download(webImageFile, exeWorkingDir, "Image") = True) Then

                    'Adds the image and object to be compressed in the case we are wanting to save a package
                    If operation = ContentOperation.CreatePackage Then
                        filesCreated.Add(modelFileName) : filesCreated.Add(modelImage)
                    End If

                    'Add to the download link the current model
                    recordDownload(modelID)

                    'Add the object downloaded to the downloadFile text
                    downlaodFileText += modelDescription & System.Environment.NewLine


                    If System.IO.Path.GetExtension(modelFileName).ToLower = ".iez" AndAlso Not String.IsNullOrEmpty(webDocLocation) Then
                        For Each item In webDocLocation.Split(","c)
                            'Seperate the contents into segments based on the location of the / character and then parse the directory and allowable types
                            If Not String.IsNullOrEmpty(item) Then
                                Dim tempArray() As String = item.Split("/"c)
                                'Only product and price updates are extracted from the model package
                                If Not String.IsNullOrEmpty(tempArray(0)) Then
                                    If tempArray(1) = "produpdate" Or tempArray(1) = "priceupdate" Then
                                        modelDocFilePath = "documents/" 'Set the association document filepath to documents
                                        webDocName = siteAddress & modelDocFilePath & tempArray(0).Trim() 'Create the webDocumentFile path to download

                                        'Check that the download is successful and the file is downloaded
                                        If Download(webDocName, exeWorkingDir, "") = True Then
                                            If operation = ContentOperation.CreatePackage Then
                                                filesCreated.Add(tempArray(0).Trim()) 'Add the file created to the local list of files created
                                            End If

                                            If ExtractITM(fileWriter, modelFileName, tempArray(0), webImportFileDateSubmitted, webImportUserName, downloadedCount, tempArray(1), filesCreated, modelImage, webImageFileOriginalFileName) = True Then
                                                isITMDownloaded = True
                                            End If
                                        End If
                                    End If
                                End If


                            End If
                        Next
                    End If

                    'Add the objects to the file, however we need to differentiate between pricelists and Item Update Lists
                    fileWriter.WriteStartElement("object")
                    fileWriter.WriteAttributeString("id", "Download" & downloadedCount + 1)
                    fileWriter.WriteAttributeString("status", "Download Complete")
                    fileWriter.WriteAttributeString("description", modelDescription)
                    fileWriter.WriteAttributeString("level", modelType)
                    fileWriter.WriteAttributeString("datesubmitted", webImportFileDateSubmitted)
                    fileWriter.WriteAttributeString("usersubmitted", webImportUserName)
                    fileWriter.WriteAttributeString("path", webModelDefaultPath)

                    fileWriter.WriteStartElement("file")
                    fileWriter.WriteAttributeString("type", "object")
                    fileWriter.WriteAttributeString("originalfilename", webImportOriginalFileName)
                    fileWriter.WriteString(modelFileName)
                    fileWriter.WriteEndElement()

                    'Add the image files to the XML File
                    fileWriter.WriteStartElement("file")
                    fileWriter.WriteAttributeString("type", "image")
                    fileWriter.WriteAttributeString("originalfilename", webImageFileOriginalFileName)
                    fileWriter.WriteString(modelImage)
                    fileWriter.WriteEndElement()

                    'Add the associated documents to the XML File
                    If Not String.IsNullOrEmpty(webDocLocation) Then
                        For Each item In webDocLocation.Split(","c)
                            'Seperate the contents into segments based on the location of the / character and then parse the directory and allowable types
                            If Not String.IsNullOrEmpty(item) Then
                                Dim tempArray() As String = item.Split("/"c)
                                If Not String.IsNullOrEmpty(tempArray(0)) Then
                                    If tempArray(1) = "pricelist" Then
                                        modelDocFilePath = "pricelists/"
                                    Else
                                        modelDocFilePath = "documents/" 'Set the association document filepath to documents
                                    End If
                                    webDocName = siteAddress & modelDocFilePath & tempArray(0).Trim() 'Create the webDocumentFile path to download

                                    'Check that the download is successful and the file is downloaded
                                    If Download(webDocName, exeWorkingDir, "") = True Then
                                        If operation = ContentOperation.CreatePackage Then
                                            filesCreated.Add(tempArray(0).Trim()) 'Add the file created to the local list of files created
                                        End If
                                        'Begin writing the information in the XML file now that files are present

                                        fileWriter.WriteStartElement("file")
                                        'Check to see if we are working with a pricelist and need to add a different type
                                        If tempArray(1) = "pricelist" Then
                                            fileWriter.WriteAttributeString("type", "pricelist")
                                        ElseIf tempArray(1) = "installtimes" Then
                                            fileWriter.WriteAttributeString("type", "installtimes")
                                        ElseIf tempArray(1) = "installupdate" Then
                                            fileWriter.WriteAttributeString("type", "installupdate")
                                        Else
                                            fileWriter.WriteAttributeString("type", "doc")
                                        End If
                                        fileWriter.WriteString(tempArray(0))
                                        fileWriter.WriteEndElement()
                                    End If
                                End If
                            End If
                        Next
                    End If
                    fileWriter.WriteEndElement()
                Else
                    fileWriter.WriteStartElement("object")
                    fileWriter.WriteAttributeString("id", "Download" & downloadedCount + 1)
                    fileWriter.WriteAttributeString("status", "Download Failed")
                    fileWriter.WriteAttributeString("description", modelDescription)
                    fileWriter.WriteAttributeString("level", modelType)
                    fileWriter.WriteAttributeString("datesubmitted", webImportFileDateSubmitted)
                    fileWriter.WriteAttributeString("usersubmitted", webImportUserName)
                    fileWriter.WriteStartElement("file")
                    fileWriter.WriteAttributeString("type", "object")
                    fileWriter.WriteAttributeString("originalfilename", webImportOriginalFileName)
                    fileWriter.WriteString(modelFileName)
                    fileWriter.WriteEndElement()

                    fileWriter.WriteStartElement("file")
                    fileWriter.WriteAttributeString("type", "image")
                    fileWriter.WriteAttributeString("originalfilename", webImageFileOriginalFileName)
                    fileWriter.WriteString(modelImage)
                    fileWriter.WriteEndElement()
                    fileWriter.WriteEndElement()
                End If
                downloadedCount += 1 'Each object in the import XML gets its own id

            Catch ex As Exception
                MessageBox.Show("ErrorDownloading " & modelDescription, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            pbar.PerformStep() 'Step the progress bar by 1
            Me.Cursor = Cursors.Default
        Next

        If k > 0 Then
            fileWriter.WriteEndElement()
            fileWriter.WriteEndDocument()
            fileWriter.Close()

            'Business logic that controls whether to cretae the package file after the progress records can be worked with
            If operation = ContentOperation.CreatePackage Then
                Dim tempPath As String = exeWorkingDir & "/" & Guid.NewGuid.ToString & "/"
                Try
                    filesCreated.Add(xmlFileName)
                    'Create a temp directory to copy the downloaded files to
                    If Not Directory.Exists(tempPath) Then
                        Directory.CreateDirectory(tempPath)
                    End If

                    'Move the files that were created into the temp directory
                    For Each item In filesCreated
                        Dim filePath As String = exeWorkingDir & "/" & item
                        If File.Exists(filePath) Then
                            If System.IO.File.Exists(tempPath & Path.GetFileName(item)) Then
                                System.IO.File.Delete(tempPath & Path.GetFileName(item))
                            End If
                            System.IO.File.Move(filePath, tempPath & Path.GetFileName(item))
                        End If
                    Next

                    Dim sfd As New SaveFileDialog
                    sfd.Filter = "ipk files (*.ipk)|*.ipk"
                    If sfd.ShowDialog() = DialogResult.OK Then
                        If System.IO.File.Exists(sfd.FileName) Then
                            System.IO.File.Delete(sfd.FileName)
                        End If
                        System.IO.Compression.ZipFile.CreateFromDirectory(tempPath, sfd.FileName)
                        lstDownLoadList.Items.Clear() 'Clear the download list
                        dtDownload.Rows.Clear() 'Clear the datatable
                        pbar.Value = 1 'Set the value of the progress bar back to 1
                        System.IO.Directory.Delete(tempPath, True) 'Remove the temp path before shutdown
                        MessageBox.Show("Package Created Successfully", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        pbar.Value = 1
                    End If
                Catch ex As Exception
                    MessageBox.Show("Package Creation Failed", "Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    If Directory.Exists(tempPath) Then Directory.Delete(tempPath, True) 'Also when the save is cancelled or fails
                End Try
            End If

            Threading.Thread.Sleep(1000) : downLoadTrue = True 'Sleep the thread to pause for user feedback messages to be written to screen

            If operation = ContentOperation.DownloadContent Then
                Me.Close() 'Close the form after successful runs
            End If

            Return True
        ElseIf k = 0 Then
            fileWriter.Close()
            Me.DataRepeater1.Show()

            System.IO.File.Delete(exeWorkingDir & "\" & xmlFileName) 'Delete the created xml file
            Return False
        End If
    End Function
#End Region

#Region "ExtractITM"

    Public Function ExtractITM(ByRef xmlWriter As XmlTextWriter, _
                               ByVal iezFileName As String, _
                               ByVal prodUpdateFileName As String, _
                               ByVal dateSubmitted As String, _
                               ByVal userSubmitted As String, _
                               ByRef downloadCount As Integer, _
                               ByVal docType As String, _
                               ByRef lstDocs As List(Of String), _
                               ByVal modelImageName As String, _
                               ByVal modelOrigImageName As String) As Boolean
        Dim isSuccess As Boolean = False
        Dim tempDir As String = exeWorkingDir & "/TempIEZ/"

        Try
            Try
                If Not Directory.Exists(tempDir) Then
                    Directory.CreateDirectory(tempDir)
                End If
                IO.Compression.ZipFile.ExtractToDirectory(iezFileName, tempDir)

                Dim files() As String = System.IO.Directory.GetFiles(tempDir, "*.ITM", System.IO.SearchOption.AllDirectories)

                If files.Length > 0 Then
                    For Each file As String In files
                        Try
                            If System.IO.File.Exists(file) Then
                                Dim filePath As String = System.IO.Path.GetDirectoryName(file).Remove(0, tempDir.Length).Replace("\", "/")
                                Dim filename As String = System.Guid.NewGuid.ToString & ".ITM"
                                System.IO.File.Copy(file, exeWorkingDir & "/" & filename)

                                'Add the file to the list fo items to compress
                                lstDocs.Add(filename)

                                xmlWriter.WriteStartElement("object")
                                xmlWriter.WriteAttributeString("id", "Download" & downloadCount + 1)
                                xmlWriter.WriteAttributeString("status", "Download Complete")
                                xmlWriter.WriteAttributeString("description", System.IO.Path.GetFileNameWithoutExtension(file))
                                xmlWriter.WriteAttributeString("level", "Level1")
                                xmlWriter.WriteAttributeString("datesubmitted", dateSubmitted)
                                xmlWriter.WriteAttributeString("usersubmitted", userSubmitted)
                                xmlWriter.WriteAttributeString("path", filePath)

                                xmlWriter.WriteStartElement("file")
                                xmlWriter.WriteAttributeString("type", "object")
                                xmlWriter.WriteAttributeString("originalfilename", System.IO.Path.GetFileName(file))
                                xmlWriter.WriteString(filename)
                                xmlWriter.WriteEndElement()

                                'Write the image file to the system
                                xmlWriter.WriteStartElement("file")
                                xmlWriter.WriteAttributeString("type", "image")
                                xmlWriter.WriteAttributeString("originalfilename", modelOrigImageName)
                                xmlWriter.WriteString(modelImageName)
                                xmlWriter.WriteEndElement()


                                'Write the document file to the system
                                xmlWriter.WriteStartElement("file")
                                xmlWriter.WriteAttributeString("type", docType)
                                xmlWriter.WriteString(prodUpdateFileName)
                                xmlWriter.WriteEndElement()

                                xmlWriter.WriteEndElement()

                                downloadCount += 1
                            End If
                        Catch ex As Exception

                        End Try
                    Next
                End If

                isSuccess = True
            Catch ex As Exception

            End Try

        Finally
            System.IO.Directory.Delete(tempDir, True)
        End Try
        Return isSuccess
    End Function

#End Region

#Region " ContextMenu "
    'Defines the context menu for the search result
    Private Sub contextMenuDownload_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles contextMenuDownload.Opening
        Dim selectItemCount As Integer
        selectItemCount = lstDownLoadList.SelectedItems.Count
        If selectItemCount < 1 Then 'If nothing is selected, don't show a menu
            e.Cancel = True
        ElseIf selectItemCount > 1 Then
            contextMenuDownload.Items.Item("GoToModelEntryToolStripMenuItem").Enabled = False
        Else
            contextMenuDownload.Items.Item("GoToModelEntryToolStripMenuItem").Enabled = True
        End If
    End Sub
#End Region

#Region " GoToModelEntry"
    'Takes the selected item in the listview, in this case the downloadList and pops the entry into the search list
    Private Sub GoToModelEntryToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GoToModelEntryToolStripMenuItem.Click
        Dim dr As DataRow
        Dim dlItem As ListViewItem
        Dim modelID As String
        Dim modelDescription As String = Nothing
        Dim toolTip As New ToolTip

        toolTip.SetToolTip(Me.btnBack, "Click to go Back to Search Results") 'Set the tooltip for when the user clicks on the back button
        btnBack.Visible = True 'The btnback will make the search results appear, so the user can remain consistent during a download
        downLoadSearch += 1 'a stepper variable used to distinguish between the current search and past searchs

        For Each dlItem In lstDownLoadList.SelectedItems 'In code for multiple selection of downloadItems
            modelID = CStr(dlItem.Tag) 'Grab the selected item from the list 
            modelDescription = dlItem.Text 'Grab the selected item from the listView and store modelDescription
            dr = dtDownload.Rows.Find(modelID) 'Find the row that matches whats in the downloadlist
            copyToTempTable() 'Handles the copying to a cache of the search
            dtSearch.Rows.Clear() 'Clear the dtSearch table
            dtSearch.ImportRow(dr) 'Add the current row to the datasource for the imagerepeater
        Next

        DataRepeater1.DataSource = dtSearch 'Set the datasource equal to the new search results in the search results panel
        lblResultsInfo.Text = "Viewing Download Entry: " & modelDescription 'Set the information label to inform the user
    End Sub

#End Region

#Region "Delete Entry From List"
    Private Sub DeleteEntryFromListToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteEntryFromListToolStripMenuItem.Click
        Dim dr As DataRow
        Dim modelID As String
        Dim modelDesc As String
        Dim rowModelID As String
        Dim dlItem As ListViewItem
        Dim i As Integer

        For Each dlItem In lstDownLoadList.SelectedItems
            modelID = CStr(dlItem.Tag)
            dr = dtDownload.Rows.Find(modelID)
            dr.Delete()
        Next

        lstDownLoadList.Items.Clear()
        Dim itm As ListViewItem

        For i = 0 To dtDownload.Rows.Count - 1
            itm = New ListViewItem
            modelDesc = dtDownload.Rows(i).Item("ModelDescription").ToString
            rowModelID = dtDownload.Rows(i).Item("ModelID").ToString
            itm.Text = modelDesc
            itm.Tag = rowModelID
            lstDownLoadList.Items.Add(itm)
        Next
    End Sub
#End Region

#Region "AddToDownloadList"
    Private Sub btntsAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btntsAdd.Click
        'Local variable declarations here

        Dim modelUnits As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelDimensionTypeName").ToString
        Dim modelDateSubmitted As String
        Dim dataRow As DataRow
        Dim modelID As String
        Dim modelLibName As String
        Dim modelDescription As String
        Dim modelManufacturer As String
        Dim modelUpdated As String
        Dim modelType As String
        Dim modelRevision As String
        Dim modelUsername As String
        Dim modelFileSize As String
        Dim modelImageName As String
        Dim modelImageOriginalName As String
        Dim modelImageWidth As Integer
        Dim modelImageHeight As Integer
        Dim modelDocs As String
        Dim modelFileName As String
        Dim modelTypeDescription As String
        Dim modelDefaultPath As String
        Dim pkField() As DataColumn 'Holds the primarykey field
        Dim selectItems As ListViewItem
        Dim modelIDColumn As DataColumn
        Dim descriptionColumn As DataColumn
        Dim manufacturerColumn As DataColumn
        Dim submittedColumn As DataColumn
        Dim modelTypeColumn As DataColumn
        Dim fileNameColumn As DataColumn
        Dim updatedColumn As DataColumn
        Dim docsColumn As DataColumn
        Dim modelnameColumn As DataColumn
        Dim defaultPathColumn As DataColumn
        Dim revColumn As DataColumn
        Dim typeDescriptionColumn As DataColumn
        Dim submitterColumn As DataColumn
        Dim fileSizeColumn As DataColumn
        Dim impImageColumn As DataColumn
        Dim OrigimpImageColumn As DataColumn
        Dim imgWidthColumn As DataColumn
        Dim imgHeightColumn As DataColumn
#Region "Check UnitType"
        'Check that the unit types are the same
        If isMetric = True And modelUnits.ToLower = "imperial" Then
            MessageBox.Show("Download Imperial Content to Metric Configuration", "Invalid Operation", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ElseIf isMetric = False And modelUnits.ToLower = "metric" Then
            MessageBox.Show("Download Metric Content to Imperial Configuration", "Invalid Operation", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
#End Region

            modelID = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelID").ToString 'Get the hidden model id from the user control
            modelDescription = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelDescription").ToString
            modelLibName = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelOriginalFileName").ToString
            modelManufacturer = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ManufacturerName").ToString
            modelDateSubmitted = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("DateSubmitted").ToString
            modelUpdated = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelUpdated").ToString
            modelTypeDescription = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelTypeDescription").ToString
            modelType = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelType").ToString
            modelRevision = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelRevisionNumber").ToString
            modelUsername = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("Username").ToString
            modelFileSize = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("FileSize").ToString
            modelImageName = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelImageFileName").ToString
            modelImageOriginalName = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelImageOriginalFileName").ToString
            modelImageWidth = CInt(dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("imgWidth"))
            modelImageHeight = CInt(dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("imgHeight"))
            modelFileName = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelFileName").ToString
            modelDocs = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelDocs").ToString
            modelDefaultPath = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelDefaultPath").ToString
            ReDim pkField(0) 'Set the array size to one

            selectItems = New ListViewItem
            'ModelID,ModelDescription,ModelOriginalFileName,ManufacturerName,DateSubmitted,ModelUpdated,
            'ModelTypeDescription,ModelType,ModelRevisionNumber,Username,FileSize,ModelImageFileName,ModelImageOriginalFileName,
            'ImgHeight,ImgWidth,ModelFileName,ModelDocs,ModelDefaultPath 
            If dtDownload.Columns.Count = 0 Then

                'Create the datatable for all new selections
                modelIDColumn = New DataColumn("ModelID")
                modelIDColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(modelIDColumn)

                descriptionColumn = New DataColumn("ModelDescription")
                descriptionColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(descriptionColumn)

                modelnameColumn = New DataColumn("ModelOriginalFileName")
                modelnameColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(modelnameColumn)

                manufacturerColumn = New DataColumn("ManufacturerName")
                manufacturerColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(manufacturerColumn)

                submittedColumn = New DataColumn("DateSubmitted")
                submittedColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(submittedColumn)

                updatedColumn = New DataColumn("ModelUpdated")
                updatedColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(updatedColumn)

                typeDescriptionColumn = New DataColumn("ModelTypeDescription")
                typeDescriptionColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(typeDescriptionColumn)

                modelTypeColumn = New DataColumn("ModelType")
                modelTypeColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(modelTypeColumn)

                revColumn = New DataColumn("ModelRevisionNumber")
                revColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(revColumn)

                submitterColumn = New DataColumn("Username")
                submitterColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(submitterColumn)

                fileSizeColumn = New DataColumn("FileSize")
                fileSizeColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(fileSizeColumn)

                impImageColumn = New DataColumn("ModelImageFileName")
                impImageColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(impImageColumn)

                OrigimpImageColumn = New DataColumn("ModelImageOriginalFileName")
                OrigimpImageColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(OrigimpImageColumn)

                imgWidthColumn = New DataColumn("imgWidth")
                imgWidthColumn.DataType = System.Type.GetType("System.Int32")
                dtDownload.Columns.Add(imgWidthColumn)

                imgHeightColumn = New DataColumn("imgHeight")
                imgHeightColumn.DataType = System.Type.GetType("System.Int32")
                dtDownload.Columns.Add(imgHeightColumn)

                'These Colummns will not be displayed but they are required for the download component
                fileNameColumn = New DataColumn("ModelFileName")
                fileNameColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(fileNameColumn)

                docsColumn = New DataColumn("ModelDocs")
                docsColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(docsColumn)

                defaultPathColumn = New DataColumn("ModelDefaultPath")
                defaultPathColumn.DataType = System.Type.GetType("System.String")
                dtDownload.Columns.Add(defaultPathColumn)

                pkField(0) = modelIDColumn
                dtDownload.PrimaryKey = pkField

            End If

            If lstDownLoadList.Items.Count > 0 Then
                For Each items As ListViewItem In lstDownLoadList.Items
                    If items.Tag = modelID Then
                        MessageBox.Show("The Content Entry is Already in the List", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                Next
            End If

            selectItems.Tag = modelID : selectItems.Text = modelDescription : lstDownLoadList.Items.Add(selectItems)
            dataRow = dtDownload.NewRow()

            dataRow.Item("ModelID") = modelID
            dataRow.Item("ModelDescription") = modelDescription
            dataRow.Item("ModelOriginalFileName") = modelLibName
            dataRow.Item("ManufacturerName") = modelManufacturer
            dataRow.Item("DateSubmitted") = modelDateSubmitted
            dataRow.Item("ModelUpdated") = modelUpdated
            dataRow.Item("ModelTypeDescription") = modelTypeDescription
            dataRow.Item("ModelType") = modelType
            dataRow.Item("ModelRevisionNumber") = modelRevision
            dataRow.Item("Username") = modelUsername
            dataRow.Item("FileSize") = modelFileSize
            dataRow.Item("ModelImageFileName") = modelImageName
            dataRow.Item("ModelImageOriginalFileName") = modelImageOriginalName
            dataRow.Item("imgWidth") = modelImageWidth
            dataRow.Item("imgHeight") = modelImageHeight
            dataRow.Item("ModelFileName") = modelFileName
            dataRow.Item("ModelDocs") = modelDocs
            dataRow.Item("ModelDefaultPath") = modelDefaultPath

            dtDownload.Rows.Add(dataRow)
        End If
    End Sub
#End Region

#Region "View Notes"
    'Creates a new html form similar to the display page as a view of the notes and associated document links
    Private Sub btntsViewNotes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btntsViewNotes.Click
        Dim modelID As New Guid(dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelID").ToString) 'Cast the model id
        Dim dtModelNotes As New DataTable 'Datatable to store the returning dataset
        Dim htmlNotes As String = String.Empty 'Variable declarlation to store the html string
        Dim senderHtml As String = String.Empty 'variable Declaration to store the html string
        Dim bottomHtml As String = String.Empty 'Variable declaration to store the string part 2
        Dim modelDescription As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelDescription").ToString() 'Get the user friendly model description

        dtModelNotes = client.getModelNotes(modelID) 'Cache the datatable returned by the webservice

        If dtModelNotes.Rows.Count = 0 Then 'Check the row count
            MessageBox.Show("No Notes to View", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information) : Exit Sub
        Else
            For Each dr As DataRow In dtModelNotes.Rows
                'Begin constructing the message body
                'Replace all of the html content with the appropriate path to make the image traversable
                If dr.Item("ModelNotes").ToString().Contains("img src=") Then
                    dr.Item("ModelNotes") = dr.Item("ModelNotes").ToString().Replace("/MAP%20Content/", "http://content.example/MAP%20Content/")
                End If

                htmlNotes = "<td valign=""top""><p>" & dr.Item("ModelNotes").ToString() & "</p></td></tr>"
                senderHtml += htmlNotes
            Next
        End If

        'Cache the doument
        senderHtml = "<html><head><style type=""text/css"">p{font-family: Tahoma,verdana,helvetica,arial,sans-serif; font-size: 11px;}table{width: 100%; cellpadding:0px; cellspacing:0px; border-spacing:0px; border: solid 1px #dcdcdc;}td{border: solid 1px #dcdcdc; padding: 5px; margin: 0px}</style></head><body><table cellspacing=""0""><tr><td><p><b>Notes</b></p></td></tr>" & senderHtml & "</table>"
        bottomHtml = modelDocs() 'Get the modelDocs triggers the busines logic to get the associated documents of the ;model

        Dim modeldocWindow As New frmModelNotes 'Create a new instance of the html window
        modeldocWindow.WebBrowser1.DocumentText = senderHtml & bottomHtml & "</body></html>"
        modeldocWindow.Text = modelDescription 'Set the title of the messagebox
        modeldocWindow.ShowDialog() 'Show the new window in modal form
    End Sub
#End Region

#Region "modelDocs"
    'Creates a table of the associated documents of the model
    Public Function modelDocs() As String
        Dim modelID As New Guid(dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelID").ToString) 'Cast the model id
        Dim dtModelDocs As New DataTable 'Datatable to store the returning modelDocs
        Dim htmlDocs As String = String.Empty 'Variable declarlation to store the html string
        Dim senderHtml As String = String.Empty 'Variable declaration for the modelDocs html part
        Dim bottomHtml As String = String.Empty 'Variable declaration for the hmtl part of the modeldocs
        Dim webDocLocation As String = siteAddress & "Documents/" 'Variable to store the modelDocs filepath on the site
        Dim webDocs As String = dtSearch.Rows(DataRepeater1.CurrentItemIndex).Item("ModelDocs").ToString() 'variable to store a string that checks that there are Associated Docs

        If webDocs.Equals(String.Empty) Then 'Quick check for associatedDocs... Only create the next part of the page if there are associated docs
            Return String.Empty
        Else
            dtModelDocs = client.getModelDocuments(modelID) 'Cache the doument

            For Each dr As DataRow In dtModelDocs.Rows
                htmlDocs = "<tr><td valign=""top""><p>" & System.Net.WebUtility.HtmlEncode(dr.Item("DateSubmitted").ToString) & "</p></td><td valign=""top""><p>" & System.Net.WebUtility.HtmlEncode(dr.Item("ModelDocumentOriginalFileName").ToString) & "</p></td><td valign=""top"">" & System.Net.WebUtility.HtmlEncode(dr.Item("ModelDocumentDescription").ToString) & "</td><td valign=""top""><p><a target=""_blank"" href=""" & System.Net.WebUtility.HtmlEncode(webDocLocation & dr.Item("ModelDocumentOriginalFileName").ToString) & """>View</a></p></td></tr>"
                senderHtml += htmlDocs
            Next

            bottomHtml = "<br /><br /><style type=""text/css"">p{font-family: Tahoma,verdana,helvetica,arial,sans-serif; font-size: 11px;}table{width: 100%; cellpadding:0px; cellspacing:0px; border-spacing:0px; border: solid 1px #dcdcdc;}td{border: solid 1px #dcdcdc; padding: 5px; margin: 0px}th{border: solid 1px #dcdcdc; padding: 5px; margin: 0px}</style><table cellspacing=""0""><tr align=left><th colspan=4><p><b>Associated Documents</b></p></th></tr><tr><td><p><b>Submitted</b></p></td><td><p><b>Filename</b></p></td><td><p><b>Notes</b></p></td><td><p><b>View File</b></p></td></tr>" & senderHtml & "</table>"

            Return bottomHtml
        End If
    End Function
#End Region

#Region "btnback_click"
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        downLoadSearch = 0 : dtSearch.Rows.Clear() : dtSearch = dtTemp.Copy() : dtTemp.Rows.Clear() 'Lines of code that reset the repeater properly
        DataRepeater1.DataSource = dtSearch : btnBack.Visible = False : lblResultsInfo.Text = cachedSearchLabel
    End Sub
#End Region

#Region " copyToTempTable "
    Sub copyToTempTable()
        If downLoadSearch = 1 Then
            'create a copy of the searchTable here
            dtTemp = dtSearch.Clone()
            dtTemp = dtSearch.Copy()
        End If
    End Sub
#End Region

#Region "Search with Enter Key"
    Private Sub txtKeywords_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtKeywords.KeyUp
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            If txtKeywords.Text.Length > 1 Then btnSearch_Click(sender, e)
        End If
    End Sub
#End Region

#Region " record download "
    Public Sub recordDownload(ByVal modelid As String)
        client.recordDownload(String.Empty, modelid)
    End Sub
#End Region


End Class
