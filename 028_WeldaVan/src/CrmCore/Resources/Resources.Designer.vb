Option Strict On
Option Explicit On


Namespace CrmCore.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("WeldaVan.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ArrowLeftBlue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ArrowLeftBlue", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ArrowRightBlue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ArrowRightBlue", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Backstage_Back() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Backstage-Back", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Backstage_Logo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Backstage-Logo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Base_Image() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Base_Image", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property beadcrumb_arrow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("beadcrumb_arrow", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property beadcrumb_arrow_down() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("beadcrumb_arrow_down", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property breadcrumb_more() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("breadcrumb_more", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property collapse_arrow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("collapse_arrow", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property collapse_pin() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("collapse_pin", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property logo_pscrm_formicon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("logo_pscrm_formicon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property menu_close() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("menu_close", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property menu_maximize() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("menu_maximize", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property menu_minimize() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("menu_minimize", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property menu_restore() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("menu_restore", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Multi_size() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Multi_size", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;html&gt;
        '''&lt;p&gt;Hi,&lt;br /&gt;&lt;br /&gt;At the moment our delivery details as uploaded to our website are incorrect and are not reflecting our current capacity. Could you please update the delivery details to the below stated so our clients get the correct information.&lt;br /&gt;&lt;br /&gt;Departure City: xxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxx&lt;br /&gt;&lt;br /&gt;Delivery days and times:&lt;br /&gt;Day: Day should be detailed here 
        '''       Time: 8am - 5pm &lt;br /&gt;Day: Day should be detailed here
        '''       Time: 8am - 5pm &lt;br /&gt;Day: Day should be detailed here
        '''       Time: 8a Delivery details
        '''</summary>
        Friend ReadOnly Property SelectDeliveryDetails() As String
            Get
                Return ResourceManager.GetString("SelectDeliveryDetails", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SELECT ComponentType.Name
        '''     , Component.Name
        '''     , Component.RunAsAdmin
        '''     , Component.IsCustomer
        '''     , Component.Parameter
        '''     , Component.Version
        '''  FROM Component 
        '''INNER JOIN ComponentType 
        '''    ON Component.ComponentTypeId = ComponentType.ComponentTypeId
        '''INNER JOIN MenuComponent 
        '''    ON Component.ComponentId = MenuComponent.ComponentId
        ''' WHERE Component.ComponentTypeId BETWEEN 0 AND 1
        '''  AND (Component.IsCustomer = 1 OR dbo.EsbDeveloopmentExists(Component.Name) = 0) .
        '''</summary>
        Friend ReadOnly Property SQL_MENU_CUSTOMISEROBJECTS() As String
            Get
                Return ResourceManager.GetString("SQL_MENU_CUSTOMISEROBJECTS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SELECT ComponentType.Name
        '''     , Component.Name
        '''     , Component.RunAsAdmin
        '''     , Component.IsCustomer
        '''     , Component.Parameter
        '''     , Component.Version
        '''  FROM Component 
        '''INNER JOIN ComponentType 
        '''    ON Component.ComponentTypeId = ComponentType.ComponentTypeId
        '''INNER JOIN RibbonComponent 
        '''    ON Component.ComponentId = RibbonComponent.ComponentId 
        ''' WHERE Component.ComponentTypeId BETWEEN 0 AND 1
        '''  AND (Component.IsCustomer = 1 OR dbo.EsbDeveloopmentExists(Component.Name) = 0)
        '''ORDER BY RibbonComponent.[Position].
        '''</summary>
        Friend ReadOnly Property SQL_RIBBON_CUSTOMISEROBJECTS() As String
            Get
                Return ResourceManager.GetString("SQL_RIBBON_CUSTOMISEROBJECTS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;html&gt;
        '''&lt;head&gt;
        '''  &lt;style type=&quot;text/css&quot;&gt;
        '''  body {font-family:&quot;Segoe UI&quot;; font-size:10pt; width:100%; height:100%}
        '''  a {text-decoration:none; color:#0070AD}
        '''  table.reference tr:hover td {background-color:silver}
        '''  p.recall-title {margin:0; font-weight:bold}
        '''  p.recall-memo {margin:0}
        '''  p.company {margin:0}
        '''  p.header {font-size:110%}
        '''  &lt;/style&gt;
        '''&lt;/head&gt;
        '''&lt;body&gt;
        '''  &lt;table class=&quot;reference&quot;&gt;
        '''    &lt;tr style=&quot;background-color:#0070AD&quot;&gt;
        '''      &lt;p style=&quot;color:white&quot;&gt;&lt;strong&gt;Prospect 365&lt;/strong&gt;&lt;/p&gt;
        '''    &lt;/tr&gt;
        '''    &lt;tr&gt;
        '''      &lt;p class=&quot;header&quot;&gt;&lt;strong&gt;{DESCRIPTION}&lt;/strong&gt; {RECALLDATE}&lt;/p&gt;
        '''    &lt;/tr&gt;
        '''    &lt;tr&gt;
        '''      &lt;p cla [rest of string was truncated]&quot;;.
        '''</summary>
        Friend ReadOnly Property TaskEmailTemplate() As String
            Get
                Return ResourceManager.GetString("TaskEmailTemplate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ThreeDotMenu() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ThreeDotMenu", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Hi,
        '''
        '''At the moment our delivery details as uploaded to our website are incorrect and are not reflecting our current capacity. Could you please update the delivery details to the below stated so our clients get the correct information.
        '''
        '''Departure City: 
        '''
        '''Delivery days and times:
        '''Day: &lt;Day should be detailed here&gt;
        '''Time: 8am - 5pm
        '''
        '''Kind Regards,.
        '''</summary>
        Friend ReadOnly Property UpdateDeliveryDetails() As String
            Get
                Return ResourceManager.GetString("UpdateDeliveryDetails", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property usermenu_arrow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("usermenu_arrow", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property window_pin() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("window_pin", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property window_unpin() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("window_unpin", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
