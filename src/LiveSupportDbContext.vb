Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Data.Entity.ModelConfiguration
Imports System.Data.Entity.Database
Public Class LiveSupportDbContext
    Inherits DbContext

    Sub New()
        ' Connects through the connection string or database named "LiveSupportDbContext".
        MyBase.New("LiveSupportDbContext")
    End Sub

    ' Add a DbSet for each entity type that you want to include in your model. For more information 
    ' on configuring and using a Code First model, see http://go.microsoft.com/fwlink/?LinkId=390109.

#Region "onmodelcreate"

    ''' <summary>
    ''' No DbSet properties are declared, so these maps alone define the model. A type left out
    ''' here is not part of the model.
    ''' </summary>
    Protected Overrides Sub OnModelCreating(modelBuilder As DbModelBuilder)
        modelBuilder.Configurations.Add(New DepartmentMap())
        modelBuilder.Configurations.Add(New DepartmentUserMap())
        modelBuilder.Configurations.Add(New SettingMap())
        modelBuilder.Configurations.Add(New ChatSessionMap())
    End Sub

#End Region

End Class
