''' <summary>
''' Rules of the parser definitions: Load from a VER answer, lengths, parameters by position, invalid answers.
''' </summary>
Public Class ParserTests

    <Fact>
    Public Sub Load_TakesTypeAndFirmwareFromVerAnswer_AndReadsShippedDefinition()
        ' As ClassScale passes it on a 485 line: the address stays in front of VER.
        Dim Parser As ClassParser = ClassParser.Load("01VER,SIM100,1.02")

        Assert.NotNull(Parser)
        Assert.Equal("SIM100", Parser.ScaleType)
        Assert.Equal("1.02", Parser.FirmwareVersion)
        ' "ST,GS,+0012.345,kg" has 18 characters, so the shipped READ is expected to be found for
        ' length 18 and not for 20.
        Assert.NotNull(Parser.GetCommand("READ", 18))
        Assert.Null(Parser.GetCommand("READ", 20))
        ' Here and in the tests below, -1 is passed as the length and a command is still expected
        ' back.
        Assert.NotNull(Parser.GetCommand("WREC", -1))
        ' An unknown scale type and an answer that is not a VER reply both give Nothing, not an
        ' exception.
        Assert.Null(ClassParser.Load("VER,NOSUCHTYPE,1.0"))
        Assert.Null(ClassParser.Load("ERR"))
    End Sub

    <Fact>
    Public Sub ParseAnswer_TakesParametersByPosition_AndFlagsInvalidAnswers()
        Dim Read As ClassParser.ClassCommand = ClassParser.Load("VER,SIM100,1.02").GetCommand("READ", -1)
        ' Starts True so the first assert proves ParseAnswer writes the flag back.
        Dim Invalid As Boolean = True

        Read.ParseAnswer("ST,GS,+0012.345,kg", Invalid, "SIM100")
        Assert.False(Invalid)
        Assert.Equal({"ST", "GS", "+0012.345", "kg"}, Read.ParametersList.Select(Function(p) p.Value).ToArray())
        Assert.Equal("+0012.345 kg", Read.DisplayValue)
        ' With IsTouchScreen set, the same answer is expected to show without its unit.
        Read.IsTouchScreen = True
        Read.ParseAnswer("ST,GS,+0012.345,kg", Invalid, "SIM100")
        Assert.Equal("+0012.345", Read.DisplayValue)

        ' A bad status field (XX) or letters inside the weight (00AB) must each set the flag.
        Read.ParseAnswer("XX,GS,+0012.345,kg", Invalid, "SIM100")
        Assert.True(Invalid)
        Read.ParseAnswer("ST,GS,+00AB.345,kg", Invalid, "SIM100")
        Assert.True(Invalid)
    End Sub

    <Fact>
    Public Sub ValidateAnswer_WantsTheLengthWithoutAddress()
        Dim Read As ClassParser.ClassCommand = ClassParser.Load("VER,SIM100,1.02").GetCommand("READ", -1)

        ' 18 characters pass. The same frame with the 01 address in front (20 characters) fails,
        ' and so does a frame one character short (17).
        Assert.True(Read.ValidateAnswer("US,NT,-0001.500,kg"))
        Assert.False(Read.ValidateAnswer("01US,NT,-0001.500,kg"))
        Assert.False(Read.ValidateAnswer("US,NT,-0001.500,k"))
    End Sub

    <Fact>
    Public Sub LoadExpertMode_ReadsTheGivenFile()
        ' GetTempFileName creates an empty file; the Finally deletes it whether or not an assert
        ' fails.
        Dim FileName As String = IO.Path.GetTempFileName()
        Try
            IO.File.WriteAllText(FileName,
                "<Parser ScaleType=""X1"" FirmwareVersion=""2.0""><Command Name=""GW"" Length=""-1"" Display=""{ScaleType}: {W}"">" &
                "<Parameter Name=""W"" Start=""3"" /></Command></Parser>")
            Dim Parser As ClassParser = ClassParser.LoadExpertMode(FileName)
            Dim Invalid As Boolean = True

            Assert.Equal("X1", Parser.ScaleType)
            Assert.Equal("2.0", Parser.FirmwareVersion)
            ' "GW 12.5 kg" is 10 characters; a command declared with Length -1 is expected to
            ' match it.
            Dim Command As ClassParser.ClassCommand = Parser.GetCommand("GW", 10)
            ' Start 3 takes the answer from its fourth character, so W is "12.5 kg", and the
            ' Display template gives "X1: 12.5 kg".
            Command.ParseAnswer("GW 12.5 kg", Invalid, Parser.ScaleType)
            Assert.False(Invalid)
            Assert.Equal("X1: 12.5 kg", Command.DisplayValue)
            ' A file that does not exist gives Nothing.
            Assert.Null(ClassParser.LoadExpertMode(FileName & ".missing"))
        Finally
            IO.File.Delete(FileName)
        End Try
    End Sub

End Class
