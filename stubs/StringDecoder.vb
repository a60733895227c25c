' Stand-in for the project's string table StringDecoding.StringDecoder. Its strings stay hidden: each member
' returns an opaque token that names its number, never the text.
Namespace StringDecoding

    Public Module StringDecoder

        Private Function Hidden(number As Integer) As String
            Return "<hidden " & number & ">"
        End Function

        Public Function GetString21() As String
            Return Hidden(21)
        End Function
        Public Function GetString31() As String
            Return Hidden(31)
        End Function
        Public Function GetString32() As String
            Return Hidden(32)
        End Function
        Public Function GetString33() As String
            Return Hidden(33)
        End Function
        Public Function GetString34() As String
            Return Hidden(34)
        End Function
        Public Function GetString35() As String
            Return Hidden(35)
        End Function
        Public Function GetString36() As String
            Return Hidden(36)
        End Function
        Public Function GetString37() As String
            Return Hidden(37)
        End Function
        Public Function GetString38() As String
            Return Hidden(38)
        End Function
        Public Function GetString39() As String
            Return Hidden(39)
        End Function
        Public Function GetString40() As String
            Return Hidden(40)
        End Function
        Public Function GetString41() As String
            Return Hidden(41)
        End Function
        Public Function GetString42() As String
            Return Hidden(42)
        End Function
        Public Function GetString43() As String
            Return Hidden(43)
        End Function
        Public Function GetString44() As String
            Return Hidden(44)
        End Function
        Public Function GetString45() As String
            Return Hidden(45)
        End Function
        Public Function GetString46() As String
            Return Hidden(46)
        End Function
        Public Function GetString47() As String
            Return Hidden(47)
        End Function
        Public Function GetString48() As String
            Return Hidden(48)
        End Function
        Public Function GetString49() As String
            Return Hidden(49)
        End Function
        Public Function GetString50() As String
            Return Hidden(50)
        End Function
        Public Function GetString51() As String
            Return Hidden(51)
        End Function
        Public Function GetString52() As String
            Return Hidden(52)
        End Function
        Public Function GetString53() As String
            Return Hidden(53)
        End Function
        Public Function GetString54() As String
            Return Hidden(54)
        End Function
        Public Function GetString55() As String
            Return Hidden(55)
        End Function
        Public Function GetString56() As String
            Return Hidden(56)
        End Function
        Public Function GetString57() As String
            Return Hidden(57)
        End Function
        Public Function GetString58() As String
            Return Hidden(58)
        End Function
        Public Function GetString59() As String
            Return Hidden(59)
        End Function
        Public Function GetString60() As String
            Return Hidden(60)
        End Function
        Public Function GetString61() As String
            Return Hidden(61)
        End Function
        Public Function GetString62() As String
            Return Hidden(62)
        End Function
        Public Function GetString63() As String
            Return Hidden(63)
        End Function
        Public Function GetString64() As String
            Return Hidden(64)
        End Function
        Public Function GetString65() As String
            Return Hidden(65)
        End Function
        Public Function GetString66() As String
            Return Hidden(66)
        End Function
        Public Function GetString67() As String
            Return Hidden(67)
        End Function
        Public Function GetString68() As String
            Return Hidden(68)
        End Function
        Public Function GetString69() As String
            Return Hidden(69)
        End Function
        Public Function GetString70() As String
            Return Hidden(70)
        End Function
        Public Function GetString71() As String
            Return Hidden(71)
        End Function
        Public Function GetString72() As String
            Return Hidden(72)
        End Function
        Public Function GetString73() As String
            Return Hidden(73)
        End Function
        Public Function GetString74() As String
            Return Hidden(74)
        End Function
        Public Function GetString75() As String
            Return Hidden(75)
        End Function
        Public Function GetString76() As String
            Return Hidden(76)
        End Function
        Public Function GetString77() As String
            Return Hidden(77)
        End Function
        Public Function GetString78() As String
            Return Hidden(78)
        End Function
        Public Function GetString79() As String
            Return Hidden(79)
        End Function
        Public Function GetString80() As String
            Return Hidden(80)
        End Function
        Public Function GetString81() As String
            Return Hidden(81)
        End Function
        Public Function GetString82() As String
            Return Hidden(82)
        End Function
        Public Function GetString83() As String
            Return Hidden(83)
        End Function
        Public Function GetString84() As String
            Return Hidden(84)
        End Function
        Public Function GetString85() As String
            Return Hidden(85)
        End Function
        Public Function GetString86() As String
            Return Hidden(86)
        End Function
        Public Function GetString87() As String
            Return Hidden(87)
        End Function
        Public Function GetString88() As String
            Return Hidden(88)
        End Function
        Public Function GetString89() As String
            Return Hidden(89)
        End Function
        Public Function GetString90() As String
            Return Hidden(90)
        End Function
        Public Function GetString91() As String
            Return Hidden(91)
        End Function
        Public Function GetString92() As String
            Return Hidden(92)
        End Function
        Public Function GetString93() As String
            Return Hidden(93)
        End Function
        Public Function GetString94() As String
            Return Hidden(94)
        End Function
        Public Function GetString95() As String
            Return Hidden(95)
        End Function
        Public Function GetString96() As String
            Return Hidden(96)
        End Function
        Public Function GetString97() As String
            Return Hidden(97)
        End Function
        Public Function GetString98() As String
            Return Hidden(98)
        End Function
        Public Function GetString99() As String
            Return Hidden(99)
        End Function
        Public Function GetString100() As String
            Return Hidden(100)
        End Function
        Public Function GetString101() As String
            Return Hidden(101)
        End Function
        Public Function GetString102() As String
            Return Hidden(102)
        End Function
        Public Function GetString103() As String
            Return Hidden(103)
        End Function
        Public Function GetString104() As String
            Return Hidden(104)
        End Function
        Public Function GetString105() As String
            Return Hidden(105)
        End Function
        Public Function GetString106() As String
            Return Hidden(106)
        End Function
        Public Function GetString107() As String
            Return Hidden(107)
        End Function
        Public Function GetString108() As String
            Return Hidden(108)
        End Function
        Public Function GetString109() As String
            Return Hidden(109)
        End Function
        Public Function GetString110() As String
            Return Hidden(110)
        End Function
        Public Function GetString111() As String
            Return Hidden(111)
        End Function
        Public Function GetString112() As String
            Return Hidden(112)
        End Function
        Public Function GetString113() As String
            Return Hidden(113)
        End Function
        Public Function GetString114() As String
            Return Hidden(114)
        End Function
        Public Function GetString115() As String
            Return Hidden(115)
        End Function
        Public Function GetString116() As String
            Return Hidden(116)
        End Function
        Public Function GetString117() As String
            Return Hidden(117)
        End Function
        Public Function GetString118() As String
            Return Hidden(118)
        End Function
        Public Function GetString119() As String
            Return Hidden(119)
        End Function
        Public Function GetString120() As String
            Return Hidden(120)
        End Function
        Public Function GetString121() As String
            Return Hidden(121)
        End Function
        Public Function GetString122() As String
            Return Hidden(122)
        End Function
        Public Function GetString123() As String
            Return Hidden(123)
        End Function
        Public Function GetString124() As String
            Return Hidden(124)
        End Function
        Public Function GetString125() As String
            Return Hidden(125)
        End Function
        Public Function GetString126() As String
            Return Hidden(126)
        End Function
        Public Function GetString127() As String
            Return Hidden(127)
        End Function
        Public Function GetString128() As String
            Return Hidden(128)
        End Function
        Public Function GetString129() As String
            Return Hidden(129)
        End Function
        Public Function GetString130() As String
            Return Hidden(130)
        End Function

    End Module

End Namespace
