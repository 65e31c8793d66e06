Imports System.Reflection

''' <summary>
''' Does what a COM client of GestArm does: creates zenriVan's COM classes by name with CreateObject
''' (one object per class for the whole run) and makes the calls it reads, one a line, from the files
''' named on the command line or from standard input:
'''   ComWrappSistema.UserGetById 1            call, and print the result
'''   x = ComWrappExpedicao.SeparacaoLinhaExtraAlocar   keep the result under a name
'''   x.Encomenda = 12                         set a property of a kept result or of a class's object
'''   ComWrappExpedicao.SeparacaoLinhaExtraSave x       pass a kept result as an argument
''' Arguments are separated by spaces; "double quotes" keep spaces, "" is the empty text. Lines
''' starting with # are skipped. Each result's public properties are printed, each item of a list
''' result, and the value of ByRef arguments after the call.
''' </summary>
Module Program

    Private ReadOnly Objectos As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Guardados As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Function Main(args As String()) As Integer
        Dim falhas As Integer = 0
        Dim linhas As IEnumerable(Of String) = If(args.Length = 0, LerEntrada(), args.SelectMany(Function(f) IO.File.ReadAllLines(f)))
        For Each linha In linhas
            If linha.Trim = "" OrElse linha.Trim.StartsWith("#") Then Continue For
            Console.WriteLine("> " & linha)
            Try
                Executa(linha.Trim)
            Catch ex As Exception
                Dim causa = If(TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
                Console.WriteLine("  erro: " & causa.GetType.Name & ": " & causa.Message)
                falhas += 1
            End Try
        Next
        Return If(falhas = 0, 0, 1)
    End Function

    Private Iterator Function LerEntrada() As IEnumerable(Of String)
        Dim linha As String = Console.ReadLine()
        While linha IsNot Nothing
            Yield linha
            linha = Console.ReadLine()
        End While
    End Function

    Private Sub Executa(linha As String)
        Dim guardarEm As String = Nothing
        Dim igual = linha.IndexOf("="c)
        Dim esquerda = If(igual > 0, linha.Substring(0, igual).Trim, "")
        If esquerda <> "" AndAlso Not esquerda.Contains(" "c) AndAlso Not esquerda.Contains(""""c) Then
            If esquerda.Contains("."c) Then
                ' Property set: Classe.Propriedade = valor  or  nome.Propriedade = valor
                Dim ponto = esquerda.IndexOf("."c)
                Dim alvo = Objecto(esquerda.Substring(0, ponto))
                Dim prop = alvo.GetType.GetProperty(esquerda.Substring(ponto + 1), BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
                Dim valor = Argumentos(linha.Substring(igual + 1)).Single
                prop.SetValue(alvo, Converte(valor, prop.PropertyType))
                Return
            End If
            guardarEm = esquerda
            linha = linha.Substring(igual + 1).Trim
        End If

        Dim partes = Argumentos(linha)
        Dim chamada = CStr(partes(0))
        Dim pt = chamada.IndexOf("."c)
        Dim obj = Objecto(chamada.Substring(0, pt))
        Dim membro = chamada.Substring(pt + 1)
        Dim args = partes.Skip(1).ToArray
        Dim resultado As Object

        Dim metodo = obj.GetType.GetMethods(BindingFlags.Public Or BindingFlags.Instance).
            FirstOrDefault(Function(m) String.Equals(m.Name, membro, StringComparison.OrdinalIgnoreCase) AndAlso m.GetParameters.Length = args.Length)
        If metodo Is Nothing Then
            resultado = obj.GetType.GetProperty(membro, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase).GetValue(obj)
        Else
            Dim pars = metodo.GetParameters
            For i = 0 To args.Length - 1
                args(i) = Converte(args(i), If(pars(i).ParameterType.IsByRef, pars(i).ParameterType.GetElementType, pars(i).ParameterType))
            Next
            resultado = metodo.Invoke(obj, args)
            For i = 0 To pars.Length - 1
                If pars(i).ParameterType.IsByRef Then Console.WriteLine("  " & pars(i).Name & " = " & Texto(args(i)))
            Next
        End If

        If guardarEm IsNot Nothing Then Guardados(guardarEm) = resultado
        If metodo Is Nothing OrElse metodo.ReturnType IsNot GetType(Void) Then Mostra(resultado, "  ")
    End Sub

    ''' <summary>A kept result, else the one object of the COM class of that name.</summary>
    Private Function Objecto(nome As String) As Object
        If Guardados.ContainsKey(nome) Then Return Guardados(nome)
        If Not Objectos.ContainsKey(nome) Then Objectos(nome) = CreateObject("zenriVan." & nome)
        Return Objectos(nome)
    End Function

    Private Function Argumentos(texto As String) As List(Of Object)
        Dim res As New List(Of Object)
        Dim m = Text.RegularExpressions.Regex.Matches(texto, """([^""]*)""|(\S+)")
        For Each t As Text.RegularExpressions.Match In m
            If t.Groups(1).Success Then
                res.Add(t.Groups(1).Value)
            ElseIf Guardados.ContainsKey(t.Groups(2).Value) Then
                res.Add(Guardados(t.Groups(2).Value))
            Else
                res.Add(t.Groups(2).Value)
            End If
        Next
        Return res
    End Function

    Private Function Converte(valor As Object, tipo As Type) As Object
        If valor Is Nothing OrElse tipo.IsInstanceOfType(valor) AndAlso Not TypeOf valor Is String Then Return valor
        If tipo Is GetType(Object) OrElse tipo Is GetType(String) Then Return valor
        If tipo.IsEnum Then Return [Enum].Parse(tipo, CStr(valor), True)
        If tipo Is GetType(Date) Then Return Date.Parse(CStr(valor), Globalization.CultureInfo.InvariantCulture)
        Return Convert.ChangeType(valor, If(Nullable.GetUnderlyingType(tipo), tipo), Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Function Simples(valor As Object) As Boolean
        Return valor Is Nothing OrElse valor.GetType.IsPrimitive OrElse TypeOf valor Is String OrElse TypeOf valor Is Decimal _
            OrElse TypeOf valor Is Date OrElse valor.GetType.IsEnum
    End Function

    Private Function Texto(valor As Object) As String
        If valor Is Nothing Then Return "Nothing"
        If TypeOf valor Is Byte() Then Return "(" & CType(valor, Byte()).Length & " bytes)"
        If TypeOf valor Is Date Then Return CDate(valor).ToString("yyyy-MM-dd HH:mm:ss")
        If TypeOf valor Is IFormattable Then Return CType(valor, IFormattable).ToString(Nothing, Globalization.CultureInfo.InvariantCulture)
        Return valor.ToString
    End Function

    ''' <summary>Prints a value, or an object's public properties with each item of its lists.</summary>
    Private Sub Mostra(valor As Object, margem As String)
        If Simples(valor) OrElse TypeOf valor Is Byte() Then
            Console.WriteLine(margem & Texto(valor))
            Return
        End If
        Dim campos As New List(Of String)
        Dim listas As New List(Of KeyValuePair(Of String, IEnumerable))
        Dim membros = valor.GetType.GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(Function(p) p.GetIndexParameters.Length = 0).
            Select(Function(p) New KeyValuePair(Of String, Object)(p.Name, p.GetValue(valor))).
            Concat(valor.GetType.GetFields(BindingFlags.Public Or BindingFlags.Instance).Select(Function(f) New KeyValuePair(Of String, Object)(f.Name, f.GetValue(valor))))
        For Each m In membros
            If TypeOf m.Value Is IEnumerable AndAlso Not TypeOf m.Value Is String AndAlso Not TypeOf m.Value Is Byte() Then
                listas.Add(New KeyValuePair(Of String, IEnumerable)(m.Key, CType(m.Value, IEnumerable)))
            Else
                campos.Add(m.Key & "=" & Texto(m.Value))
            End If
        Next
        If TypeOf valor Is IEnumerable Then listas.Add(New KeyValuePair(Of String, IEnumerable)("itens", CType(valor, IEnumerable)))
        Console.WriteLine(margem & valor.GetType.Name & " " & String.Join("; ", campos))
        For Each l In listas
            Dim itens = l.Value.Cast(Of Object).ToList
            Console.WriteLine(margem & "  " & l.Key & ": " & itens.Count & " itens")
            For Each item In itens
                Mostra(item, margem & "    ")
            Next
        Next
    End Sub

End Module
