Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ObriLix.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property _error() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("_error", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property blip() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("blip", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property ErrCheckSettings() As String
            Get
                Return ResourceManager.GetString("ErrCheckSettings", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrConnError() As String
            Get
                Return ResourceManager.GetString("ErrConnError", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrEmpAllreadyConnected() As String
            Get
                Return ResourceManager.GetString("ErrEmpAllreadyConnected", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrEmpRemovedOnServer() As String
            Get
                Return ResourceManager.GetString("ErrEmpRemovedOnServer", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrError() As String
            Get
                Return ResourceManager.GetString("ErrError", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrIPAddressNotSet2() As String
            Get
                Return ResourceManager.GetString("ErrIPAddressNotSet2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrLineReceived() As String
            Get
                Return ResourceManager.GetString("ErrLineReceived", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrMinorProbConnecting() As String
            Get
                Return ResourceManager.GetString("ErrMinorProbConnecting", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrNoItemsSelected() As String
            Get
                Return ResourceManager.GetString("ErrNoItemsSelected", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrServerDown() As String
            Get
                Return ResourceManager.GetString("ErrServerDown", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrServerErr1() As String
            Get
                Return ResourceManager.GetString("ErrServerErr1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrServerErr2() As String
            Get
                Return ResourceManager.GetString("ErrServerErr2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrServerErr3() As String
            Get
                Return ResourceManager.GetString("ErrServerErr3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrServerErr4() As String
            Get
                Return ResourceManager.GetString("ErrServerErr4", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrServerErr5() As String
            Get
                Return ResourceManager.GetString("ErrServerErr5", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrUnexpDiscon() As String
            Get
                Return ResourceManager.GetString("ErrUnexpDiscon", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrUpdatingOrder() As String
            Get
                Return ResourceManager.GetString("ErrUpdatingOrder", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfBatteryNeedsCharged() As String
            Get
                Return ResourceManager.GetString("InfBatteryNeedsCharged", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfCategory() As String
            Get
                Return ResourceManager.GetString("InfCategory", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfClosed() As String
            Get
                Return ResourceManager.GetString("InfClosed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfCon2Server() As String
            Get
                Return ResourceManager.GetString("InfCon2Server", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfCustomer() As String
            Get
                Return ResourceManager.GetString("InfCustomer", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfDate() As String
            Get
                Return ResourceManager.GetString("InfDate", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfDescription() As String
            Get
                Return ResourceManager.GetString("InfDescription", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfEmployee() As String
            Get
                Return ResourceManager.GetString("InfEmployee", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfEmployee2() As String
            Get
                Return ResourceManager.GetString("InfEmployee2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfEmpSelectRecon2Server() As String
            Get
                Return ResourceManager.GetString("InfEmpSelectRecon2Server", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfFetchData() As String
            Get
                Return ResourceManager.GetString("InfFetchData", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfFetchOrders() As String
            Get
                Return ResourceManager.GetString("InfFetchOrders", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfInvReady1() As String
            Get
                Return ResourceManager.GetString("InfInvReady1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfInvReady2() As String
            Get
                Return ResourceManager.GetString("InfInvReady2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfItem() As String
            Get
                Return ResourceManager.GetString("InfItem", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfMemo2() As String
            Get
                Return ResourceManager.GetString("InfMemo2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfNoOutstOrders() As String
            Get
                Return ResourceManager.GetString("InfNoOutstOrders", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfNotAllItemPicked() As String
            Get
                Return ResourceManager.GetString("InfNotAllItemPicked", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfNothing2Print() As String
            Get
                Return ResourceManager.GetString("InfNothing2Print", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfNotValidEmail() As String
            Get
                Return ResourceManager.GetString("InfNotValidEmail", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfNumbersOnly() As String
            Get
                Return ResourceManager.GetString("InfNumbersOnly", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfOrderProcessed() As String
            Get
                Return ResourceManager.GetString("InfOrderProcessed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfOrderTransferred() As String
            Get
                Return ResourceManager.GetString("InfOrderTransferred", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfOutOrderFetched() As String
            Get
                Return ResourceManager.GetString("InfOutOrderFetched", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InFPasswordNotOK() As String
            Get
                Return ResourceManager.GetString("InFPasswordNotOK", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfPasswordOK() As String
            Get
                Return ResourceManager.GetString("InfPasswordOK", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfPleaseSelectTable() As String
            Get
                Return ResourceManager.GetString("InfPleaseSelectTable", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfPrice() As String
            Get
                Return ResourceManager.GetString("InfPrice", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfProcRequested() As String
            Get
                Return ResourceManager.GetString("InfProcRequested", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfQty() As String
            Get
                Return ResourceManager.GetString("InfQty", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfReady() As String
            Get
                Return ResourceManager.GetString("InfReady", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfSendPrintReq() As String
            Get
                Return ResourceManager.GetString("InfSendPrintReq", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfServer() As String
            Get
                Return ResourceManager.GetString("InfServer", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfServerMessage() As String
            Get
                Return ResourceManager.GetString("InfServerMessage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfServerReady() As String
            Get
                Return ResourceManager.GetString("InfServerReady", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfSettingsSaved() As String
            Get
                Return ResourceManager.GetString("InfSettingsSaved", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfTable() As String
            Get
                Return ResourceManager.GetString("InfTable", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfTableClosed1() As String
            Get
                Return ResourceManager.GetString("InfTableClosed1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfTableClosed2() As String
            Get
                Return ResourceManager.GetString("InfTableClosed2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfTmpAccountSelected() As String
            Get
                Return ResourceManager.GetString("InfTmpAccountSelected", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfTmpEmployee() As String
            Get
                Return ResourceManager.GetString("InfTmpEmployee", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InfUnRegVersion() As String
            Get
                Return ResourceManager.GetString("InfUnRegVersion", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property pop() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("pop", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property printer() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("printer", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property QstDYW2CloseTable() As String
            Get
                Return ResourceManager.GetString("QstDYW2CloseTable", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property QstPasswordPlease() As String
            Get
                Return ResourceManager.GetString("QstPasswordPlease", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property QstWouldUIP() As String
            Get
                Return ResourceManager.GetString("QstWouldUIP", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ready() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("ready", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property reminder() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("reminder", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property ringin() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("ringin", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property Title_metal_small() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Title_metal_small", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Title_metal_unreg() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Title_metal_unreg", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
