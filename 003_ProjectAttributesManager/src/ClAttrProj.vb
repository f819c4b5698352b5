''' <summary>
''' Stores one project attribute as two parallel settings, a D2C set and a User set. Each set has a
''' name, a used flag, a check text and a check state, and the object also holds an attribute number
''' and an Allplan name. ChangeDataToUser fills the D2C set from the on-screen arrays before loading
''' the User set back into them, and ChangeDataToD2C does the reverse. The object therefore keeps
''' whichever set is not currently shown.
''' </summary>
Public Class ClAttrProj

    Private iAttrNum As Integer
    Private sAllplanName As String
    Private sD2CName As String
    ''' <summary>
    ''' Filled by CBool of tsAttribUsed(i), which is "True" when the value is read from the combo
    ''' box and otherwise from the text box.
    ''' </summary>
    Private bD2CUsed As Boolean
    Private sD2CCheck As String
    Private sD2CCheckState As String
    Private sUserName As String
    ''' <summary>
    ''' Mirrors bD2CUsed for the User set and is written back into tsAttribUsed when that set is
    ''' shown.
    ''' </summary>
    Private bUserUsed As Boolean
    Private sUserCheck As String
    Private sUserCheckState As String

    Public Property CyreraAttrNum() As Integer
        Get
            Return iAttrNum
        End Get
        Set(value As Integer)
            iAttrNum = value
        End Set
    End Property
    Public Property CyreraAllplanName() As String
        Get
            Return sAllplanName
        End Get
        Set(value As String)
            sAllplanName = value
        End Set
    End Property
    Public Property CyreraD2CName() As String
        Get
            Return sD2CName
        End Get
        Set(value As String)
            sD2CName = value
        End Set
    End Property
    Public Property CyreraD2CUsed() As Boolean
        Get
            Return bD2CUsed
        End Get
        Set(value As Boolean)
            bD2CUsed = value
        End Set
    End Property
    Public Property CyreraD2CCheck() As String
        Get
            Return sD2CCheck
        End Get
        Set(value As String)
            sD2CCheck = value
        End Set
    End Property
    Public Property CyreraD2CCheckState() As String
        Get
            Return sD2CCheckState
        End Get
        Set(value As String)
            sD2CCheckState = value
        End Set
    End Property

    Public Property CyreraUserName() As String
        Get
            Return sUserName
        End Get
        Set(value As String)
            sUserName = value
        End Set
    End Property
    Public Property CyreraUserUsed() As Boolean
        Get
            Return bUserUsed
        End Get
        Set(value As Boolean)
            bUserUsed = value
        End Set
    End Property
    Public Property CyreraUserCheck() As String
        Get
            Return sUserCheck
        End Get
        Set(value As String)
            sUserCheck = value
        End Set
    End Property
    Public Property CyreraUserCheckState() As String
        Get
            Return sUserCheckState
        End Get
        Set(value As String)
            sUserCheckState = value
        End Set
    End Property

End Class
