' Stand-in for the retail host's library: creates an SMS plug-in by the name of its class.
Namespace Fennoren.Shopaid.SMS
    Public Class SMSFactory
        Public Shared Function PlugSMS(ByVal name As String) As Interfaces.ITransactionSMS
            Dim domain = AppDomain.CurrentDomain
            Dim folder = Path.Combine(domain.BaseDirectory, If(domain.RelativeSearchPath, ""))
            For Each file In Directory.GetFiles(folder, "*.dll")
                For Each t In Assembly.Load(AssemblyName.GetAssemblyName(file)).GetExportedTypes()
                    If t.Name = name AndAlso GetType(Interfaces.ITransactionSMS).IsAssignableFrom(t) Then
                        Return CType(Activator.CreateInstance(t), Interfaces.ITransactionSMS)
                    End If
                Next
            Next
            Throw New TypeLoadException("No SMS plug-in named " & name & " in " & folder)
        End Function
    End Class
End Namespace
