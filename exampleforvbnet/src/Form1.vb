''' <summary>
''' A Windows form whose button click drives five routines, each writing one PDF file through the
''' functions imported from texttopdf.dll. Each routine gets an integer handle from ApCreate or
''' ApOpen and treats only a value above zero as success. It then passes that handle to
''' ApSetFunction for settings, to the Ap*Add* calls for content, and finally to ApClose. Settings
''' such as font and page state hold across later calls on the same handle, so the order of calls
''' decides which page and font each piece of content gets. The shared fields ret and filename are
''' overwritten by every routine.
''' </summary>
Public Class Form1
	Dim ret

	dim filename as String

	 ''' <summary>
	 ''' These format flags are distinct bits, so adding them gives the same value as combining them
	 ''' with Or. For example, Ap_DT_CENTER+Ap_DT_WORDBREAK is 1+16=17.
	 ''' </summary>
	 Const  Ap_DT_LEFT =0
        Const  Ap_DT_CENTER =1
	 Const  Ap_DT_RIGHT = 2
	 Const  Ap_DT_WORDBREAK= 16
	 Const  Ap_DT_CALCRECT = 1024
        Const  Ap_DT_CALCRECTEX = 2048


Const  Ap_Set_Encrypt =105
   Const  Ap_Set_Font =106
   Const  Ap_Set_NewOrClosePage =109
   Const  Ap_Set_BookMark =110
Const  Ap_Set_ViewerPreferences =121
   Const  Ap_Set_pageOrientation =122

Const  Ap_Get_PdfPageCount= 206
   Const  Ap_Get_PdfCurrentPageSize =209
   Const  Ap_Get_StringWidth =250
   Const  Ap_Get_StringHeight = 251

''' <summary>
''' These are bit values too, so all three together sum to 1+2+4=7, the value that Security and
''' Composition pass to Ap_Set_Encrypt.
''' </summary>
Const  permission_Print = 1
   Const  permission_Copy = 2
   Const  permission_Modify =4


   Private Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal Destination As Object, ByVal Source As Object, ByVal Length As Integer)
   Private Declare Function lstrcpy Lib "Kernel" (ByVal lpszString1 As Object, ByVal lpszString2 As Object) As Integer

'Declare for texttopdf.dll
Private Declare Function ApCreate Lib "texttopdf.dll" Alias "apCreate" (Byval lpFileName as String) As Integer
Private Declare Function ApOpen Lib "texttopdf.dll" Alias "apOpen" (Byval lpFileName as String) As Integer
Private Declare Sub ApClose Lib "texttopdf.dll" Alias "apClose" (Byval id As Integer)
Private Declare Function ApAddTextEx Lib "texttopdf.dll" Alias "apAddTextEx" (Byval id As Integer,Byval x As Integer,Byval y As Integer,Byval str As String,ByVal color As Integer) As Integer
Private Declare Function ApAddText Lib "texttopdf.dll" Alias "apAddText" (Byval id As Integer,Byval x as Integer,Byval y As Integer, Byval width as Integer,Byval height As Integer,Byval str As String,Byval color As Integer,Byval bkcolor As Integer,ByVal lformat As Integer) As Integer
Private Declare Function ApAddTxt Lib "texttopdf.dll" Alias "apAddTxt" (Byval id As Integer,Byval lpFileName as String,Byval color as Integer, Byval pagewidth as Integer, Byval pageheight As Integer,Byval AutoNewLine as Integer,Byval AutoWidthAdjust as Integer, Byval LeftMargin as Integer, Byval RightMargin as Integer, Byval TopMargin as Integer, Byval BottomMargin as Integer,Byval TabSize as Integer) As Integer
Private Declare Function ApAddLine Lib "texttopdf.dll" Alias "apAddLine" (Byval id As Integer,Byval sx As Integer,Byval sy As Integer, Byval ex as Integer,Byval ey As Integer,Byval side_width As Integer,Byval side_color As Integer) As Integer
Private Declare Function ApAddRect Lib "texttopdf.dll" Alias "apAddRect" (Byval id As Integer,Byval sx As Integer,Byval sy As Integer, Byval ex as Integer,Byval ey As Integer,Byval side_width As Integer,Byval side_color As Integer, Byval flagFill As Integer,Byval fill_color As Integer) As Integer
Private Declare Function ApAddInfo Lib "texttopdf.dll" Alias "apAddInfo" (Byval id As Integer,Byval Title As String, Byval Subject As String, Byval Author As String, Byval Keywords As String, Byval Creator As String) As Integer
''' <summary>
''' This is the single entry point for settings. func_code selects the setting, and the two integers
''' and two strings carry its arguments. Unused arguments are passed as 0 or Nothing.
''' </summary>
Private Declare Function ApSetFunction Lib "texttopdf.dll" Alias "apSetFunction" (Byval id As Integer,Byval func_code As Integer,Byval Para1 As Integer,Byval Para2 As Integer, Byval szPara3 As String, <MarshalAs(UnmanagedType.LPStr)> Byval szPara4 As String) As Integer
Private Declare Function ApGetFunction Lib "texttopdf.dll" Alias "apGetFunction" (Byval id As Integer,Byval func_code As Integer,Byval Para1 As Integer,Byval Para2 As Integer, Byval szPara3 As String, Byval szPara4 As String) As Integer

''' <summary>
''' Entry point that runs the message loop until Form1 closes.
''' </summary>
Public Shared Sub Main()
       Application.Run(New Form1())
   End Sub

Private Sub Info()
       Dim id As Integer
    ' The file is created under a relative name, so it lands in the process's current directory.
    id = ApCreate("Information.pdf")
	If id > 0 Then

		'Setting Document properties
		ret = ApAddInfo(id,"Title","Subject","Author","Keywords","Creator")

		filename=("test.txt")
		' The font is set before ApAddTxt, so the text file's contents are laid out with it.
		ret = ApSetFunction (id, Ap_Set_Font, 200 , Ap_DT_WORDBREAK ,0,0)
		' Following the declared parameter order, this passes color 0 and page width and height 0,
		' turns on AutoNewLine and AutoWidthAdjust, and sets margins of 64 on all four sides and a
		' tab size of 4.
		ret = ApAddTxt (id, filename, 0, 0, 0, 1, 1, 64, 64, 64, 64, 4)

		ApClose (id)
	End If
   End Sub


Private Sub Security()

	'Readonly=0
	'Printing=1
	'Copy&Edit=2
	'Copy&Print=3
	'All=7

       Dim id As Integer
    id= ApCreate("Security.pdf")

    If  id > 0 Then

		' Encryption is set before any content is added. The passwords are "owner" and "user", and
		' the permission value is 7, which the header comment maps to All.
		ret= ApSetFunction(id,Ap_Set_Encrypt,128,7,"owner","user")

		filename=("test.txt")

		ret = ApSetFunction (id, Ap_Set_Font, 200 , Ap_DT_WORDBREAK ,0,0)
		ret = ApAddTxt (id, filename, 0, 0, 0, 1, 1, 64, 64, 64, 64, 4)

		ApClose (id)
	End If
   End Sub

Private Sub Bookmark()
       Dim id As Integer
       id =ApCreate("Bookmark.pdf")

    If id > 0 Then
		' A page is opened with a nonzero Ap_Set_NewOrClosePage call and closed with a call that
		' passes 0. Everything added between the two calls goes on that page.
		ret= ApSetFunction(id,Ap_Set_NewOrClosePage,1,1,0,0)
		'insert a page
		ret= ApSetFunction(id,Ap_Set_BookMark,0,0,"bookmark one",0)
		ret= ApSetFunction(id,Ap_Set_Font,1,48,"Arial",0)
		ret= ApAddTextEx(id,200,200,"this is a sample!",RGB(0,255,255))
		' After the first page closes, the second bookmark and the ApAddTxt content follow without
		' another explicit page-open call.
		ret= ApSetFunction(id,Ap_Set_NewOrClosePage,0,0,0,0)
		ret= ApSetFunction(id,Ap_Set_BookMark,0,0,"bookmark two",0)

		filename=("test.txt")
		ret = ApSetFunction (id, Ap_Set_Font, 200 , Ap_DT_WORDBREAK ,0,0)
		ret = ApAddTxt (id, filename, 0, 0, 0, 1, 1, 64, 64, 64, 64, 4)

		ApClose (id)
	End If
   End Sub

Private Sub Append()
       Dim id As Integer
       ' If the file already exists, a page is appended to it. Otherwise the Else branch creates
       ' it with a "First page". So the first click creates a one-page file, and each later click
       ' adds one "Appended page".
       id=ApOpen ("Append.pdf")
	If id > 0 Then
		ret= ApSetFunction(id,Ap_Set_NewOrClosePage,2,2,0,0)

		ret= ApSetFunction(id,Ap_Set_Font,1,32,"Arial",0)

		ret= ApAddTextEx(id,200,200,"Appended page",RGB(255,0,0))

		ret= ApSetFunction(id,Ap_Set_NewOrClosePage,0,0,0,0)
		ApClose (id)
	Else

		id= ApCreate("Append.pdf")
		If id > 0 Then
			ret= ApSetFunction(id,Ap_Set_NewOrClosePage,2,2,0,0)
			ret= ApSetFunction(id,Ap_Set_Font,1,32,"Arial",0)
			ret= ApAddTextEx(id,200,200,"First page",RGB(255,0,0))
			ret= ApSetFunction(id,Ap_Set_NewOrClosePage,0,0,0,0)
			ApClose (id)
		End If
	End If
   End Sub

Private Sub Composition()

	Dim id As Integer
     id=ApCreate( "Composition.pdf")

	Dim text as string
	text = "this is a sample! this is a sample! this is a sample! this is a sample!"
    If  id > 0 Then
		ApAddInfo(id,"Title","Subject","Author","Keywords","Creator")
		' The ViewerPreferences value 4096 + 4 is set here and then replaced by the value 4 a few
		' calls further down.
		ret= ApSetFunction(id,Ap_Set_ViewerPreferences,4096 + 4,2,0,0)
		ret=ApAddInfo(id,"Title","Subject","Author","Keywords","Creator")

		' The user password here is Nothing, unlike the "user" string passed in Security.
		ret= ApSetFunction(id,Ap_Set_Encrypt, 128 ,7,"owner",Nothing)
		ret= ApSetFunction(id,Ap_Set_ViewerPreferences,4,0,0,0)
		' Orientation 90 is set before the first page opens. It is reset to 0 after that page
		' closes, so the second page uses 0.
		ret= ApSetFunction(id,Ap_Set_pageOrientation,90,0,0,0)
		ret= ApSetFunction(id,Ap_Set_NewOrClosePage,1,1,0,0)

		'insert a page
		ret= ApSetFunction(id,Ap_Set_BookMark,0,0,"bookmark one",0)
		ret= ApSetFunction(id,Ap_Set_Font,1,48,"Helvetica",0)
		ret= ApAddTextEx(id,200,200,"this is a sample!",RGB(255,255,0))
		ret= ApSetFunction(id,Ap_Set_NewOrClosePage,0,0,0,0)
		ret= ApSetFunction(id,Ap_Set_pageOrientation,0,0,0,0)
		ret= ApSetFunction(id,Ap_Set_NewOrClosePage,2,2,0,0)
		'Bookmark
		ret= ApSetFunction(id,Ap_Set_BookMark,0,0,"bookmark two",0)
		ret= ApSetFunction(id,Ap_Set_Font,203,32,0,0)

		' This draws text in a 400 by 200 box at (100,100) with blue text on a magenta background,
		' using format 17, which is centred and word-wrapped.
		ret= ApAddText(id,100,100,400,200,text,RGB(0,0,255),RGB(255,0,255),Ap_DT_CENTER+Ap_DT_WORDBREAK)
		ret= ApSetFunction(id,Ap_Set_NewOrClosePage,0,0,0,0)
		ret= ApSetFunction(id,Ap_Set_NewOrClosePage,4,4,0,0)

		ret= ApSetFunction(id,Ap_Set_BookMark,0,0,"bookmark three",0)

		ret= ApAddLine(id,10,10,100,200,5,RGB(0,0,255))

		' The flagFill value of 1 fills the rectangle with RGB(255,0,255), and its green border is
		' 3 wide.
		ret= ApAddRect(id,20,210,300,400,3,RGB(0,255,0),1,RGB(255,0,255))

		ret= ApSetFunction(id,Ap_Set_NewOrClosePage,0,0,0,0)

		ApClose (id)
	End If

   End Sub

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	''' <summary>
	''' The five routines run in this fixed order. Each one writes its own file, so they share no
	''' handle.
	''' </summary>
	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
		Info()
		Security()
		Bookmark()
		Append()
		Composition()

	End Sub
End Class
