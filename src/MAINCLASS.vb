''' <summary>
''' Holds session values in shared properties and builds the ICValuManual form for a caller that
''' passes a parameter object. CallObject and CallForm both clear sErrMsg, set sisCallObj, pass the
''' parameter to Para2Var and run InitSetup before creating the form, and they keep that order.
''' </summary>
Public Class MAINCLASS
    ''' <summary>
    ''' Each property below stores its value in a Shared field, so a value set through one instance
    ''' is seen by every instance and by code that uses the class directly.
    ''' </summary>
    Private Shared v_constring As String
    Public Shared Property Set_constring() As String
        Get
            Return v_constring
        End Get
        Set(ByVal Value As String)
            v_constring = Value
        End Set
    End Property

    Private Shared v_userid As String
    Public Shared Property Set_UserId() As String
        Get
            Return v_userid
        End Get
        Set(ByVal Value As String)
            v_userid = Value
        End Set
    End Property

    Private Shared v_compid As String
    Public Shared Property Set_CompId() As String
        Get
            Return v_compid
        End Get
        Set(ByVal Value As String)
            v_compid = Value
        End Set
    End Property

    Private Shared v_branid As String
    Public Shared Property Set_BranCode() As String
        Get
            Return v_branid
        End Get
        Set(ByVal Value As String)
            v_branid = Value
        End Set
    End Property

    Private Shared v_menudesc As String
    Public Shared Property Set_Menudesc() As String
        Get
            Return v_menudesc
        End Get
        Set(ByVal Value As String)
            v_menudesc = Value
        End Set
    End Property

    Private Shared v_formpara As String
    Public Shared Property Set_FormPara() As String
        Get
            Return v_formpara
        End Get
        Set(ByVal Value As String)
            v_formpara = Value
        End Set
    End Property

    Private Shared v_linkdoc As String
    Public Shared Property Set_LinkDoc() As String
        Get
            Return v_linkdoc
        End Get
        Set(ByVal Value As String)
            v_linkdoc = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the Double sum boxed as Object; 1.5 and 2 give 3.5.
    ''' </summary>
    Function AddMyValues(ByVal Value1 As Double, ByVal Value2 As Double) As Object
        Return Value1 + Value2
    End Function

    Function CallObject(ByVal s_objtag As Object) As Object
        sErrMsg = ""
        sisCallObj = True
        Para2Var(s_objtag)
        InitSetup()
        Dim frmD As New ICValuManual
        With frmD
            ' Show returns at once, so the message returned below reflects only the setup and
            ' nothing the user does in the form.
            .Show()
        End With
        Return sErrMsg
    End Function

    Function CallForm(ByVal s_objtag As Object) As Windows.Forms.Form
        sErrMsg = ""
        sisCallObj = True
        Para2Var(s_objtag)
        InitSetup()
        Dim frmD As New ICValuManual
        ' The form is returned unshown, and the caller decides how to display it, for example with
        ' ShowDialog.
        Return frmD
    End Function

End Class
