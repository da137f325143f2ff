' Example caller: stores the passwords given on the command line in a UPIMDataSet,
' writes it to FILE as XML, reads FILE into a new set and prints its passwords.
Module Program
    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.WriteLine("usage: dotnet run --project example -- FILE PASSWORD...")
            Return 1
        End If
        Dim written As New UPIMDataSet()
        Try
            For Each password In args.Skip(1)
                written.mainPassWord.AddmainPassWordRow(password)
            Next
        Catch e As ArgumentException
            Console.WriteLine(e.Message)
            Return 1
        End Try
        written.WriteXml(args(0))
        Dim read As New UPIMDataSet()
        read.ReadXml(args(0))
        For Each row As UPIMDataSet.mainPassWordRow In read.mainPassWord
            Console.WriteLine(row.mainPassWord)
        Next
        Return 0
    End Function
End Module
