Imports System.Data.SqlClient
Imports BeltadorSecurity.DatabaseEngine
Imports BeltadorEngine3
Imports System.Deployment.Application
Imports BeltadorEngine3.BeltadorEnvironment
Imports DorviRio.Controls
Imports BeltadorNeighborhood
Imports BeltadorSecurity
Imports LiveCharts
Imports LiveCharts.Wpf
Imports BeltadorAdministration
Imports BeltadorAdministration.AdminGlobal
Imports DorviRio.UserControls
Imports System.Net.Mail
Imports BeltadorComponents
Imports BeltadorComponents.UI
Imports BeltadorComponents.Toasts




Partial Class DorviRio
    Inherits System.Windows.Forms.Form


End Class
