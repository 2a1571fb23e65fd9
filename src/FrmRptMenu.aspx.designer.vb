Option Strict On
Option Explicit On


Partial Public Class FrmRptMenu

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動欄位宣告至設計工具檔，方法是: 將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''LBAacmWordNum 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動欄位宣告至設計工具檔，方法是: 將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents LBAacmWordNum As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''CBPrintThisDataOnly 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動欄位宣告至設計工具檔，方法是: 將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents CBPrintThisDataOnly As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''RBRptList 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動欄位宣告至設計工具檔，方法是: 將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents RBRptList As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''LBMsg 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動欄位宣告至設計工具檔，方法是: 將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents LBMsg As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LBMsg1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動欄位宣告至設計工具檔，方法是: 將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents LBMsg1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''BtnList 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動欄位宣告至設計工具檔，方法是: 將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnList As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnPrint 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動欄位宣告至設計工具檔，方法是: 將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnPrint As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CBExcel 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動欄位宣告至設計工具檔，方法是: 將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents CBExcel As Global.System.Web.UI.WebControls.CheckBox
End Class
