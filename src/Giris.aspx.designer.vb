Partial Public Class Giris

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected WithEvents kullanicitex As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents sifretex As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents magazalist As Global.System.Web.UI.WebControls.DropDownList

    Protected WithEvents girisbuton As Global.System.Web.UI.WebControls.Button

    Protected WithEvents mesajlabel As Global.System.Web.UI.WebControls.Label
End Class
