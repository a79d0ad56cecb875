Imports System.Text

''' <summary>
''' Turns Chinese text into pinyin, lower case and without tones, from each character's GB2312 code.
''' </summary>
Public Class GB2PY
    ' GB2312's first-level characters (B0A1 to D7F9) stand in pinyin order, so each syllable is
    ' given with the code of its first character; a code belongs to the last syllable not above it.
    Private Shared ReadOnly _pyCodes() As Integer = { _
        &HB0A1, &HB0A3, &HB0B0, &HB0B9, &HB0BC, &HB0C5, &HB0D7, &HB0DF, &HB0EE, &HB0FA, &HB1AD, &HB1BC, _
        &HB1C0, &HB1C6, &HB1DE, &HB1EA, &HB1EE, &HB1F2, &HB1F8, &HB2A3, &HB2B8, &HB2C1, &HB2C2, &HB2CD, _
        &HB2D4, &HB2D9, &HB2DE, &HB2E3, &HB2E5, &HB2F0, &HB2F3, &HB2FD, &HB3AC, &HB3B5, &HB3BB, &HB3C5, _
        &HB3D4, &HB3E4, &HB3E9, &HB3F5, &HB4A7, &HB4A8, &HB4AF, &HB4B5, &HB4BA, &HB4C1, &HB4C3, &HB4CF, _
        &HB4D5, &HB4D6, &HB4DA, &HB4DD, &HB4E5, &HB4E8, &HB4EE, &HB4F4, &HB5A2, &HB5B1, &HB5B6, &HB5C2, _
        &HB5C5, &HB5CC, &HB5DF, &HB5EF, &HB5F8, &HB6A1, &HB6AA, &HB6AB, &HB6B5, &HB6BC, &HB6CB, &HB6D1, _
        &HB6D5, &HB6DE, &HB6EA, &HB6F7, &HB6F8, &HB7A2, &HB7AA, &HB7BB, &HB7C6, &HB7D2, &HB7E1, &HB7F0, _
        &HB7F1, &HB7F2, &HB8C1, &HB8C3, &HB8C9, &HB8D4, &HB8DD, &HB8E7, &HB8F8, &HB8F9, &HB8FB, &HB9A4, _
        &HB9B3, &HB9BC, &HB9CE, &HB9D4, &HB9D7, &HB9E2, &HB9E5, &HB9F5, &HB9F8, &HB9FE, &HBAA1, &HBAA8, _
        &HBABB, &HBABE, &HBAC7, &HBAD9, &HBADB, &HBADF, &HBAE4, &HBAED, &HBAF4, &HBBA8, &HBBB1, &HBBB6, _
        &HBBC4, &HBBD2, &HBBE7, &HBBED, &HBBF7, &HBCCE, &HBCDF, &HBDA9, &HBDB6, &HBDD2, &HBDED, &HBEA3, _
        &HBEBC, &HBEBE, &HBECF, &HBEE8, &HBEEF, &HBEF9, &HBFA6, &HBFAA, &HBFAF, &HBFB5, &HBFBC, &HBFC0, _
        &HBFCF, &HBFD3, &HBFD5, &HBFD9, &HBFDD, &HBFE4, &HBFE9, &HBFED, &HBFEF, &HBFF7, &HC0A4, &HC0A8, _
        &HC0AC, &HC0B3, &HC0B6, &HC0C5, &HC0CC, &HC0D5, &HC0D7, &HC0E2, &HC0E5, &HC1A9, &HC1AA, &HC1B8, _
        &HC1C3, &HC1D0, &HC1D5, &HC1E1, &HC1EF, &HC1FA, &HC2A5, &HC2AB, &HC2BF, &HC2CD, &HC2D3, &HC2D5, _
        &HC2DC, &HC2E8, &HC2F1, &HC2F7, &HC3A2, &HC3A8, &HC3B4, &HC3B5, &HC3C5, &HC3C8, &HC3D0, &HC3DE, _
        &HC3E7, &HC3EF, &HC3F1, &HC3F7, &HC3FD, &HC3FE, &HC4B1, &HC4B4, &HC4C3, &HC4CA, &HC4CF, &HC4D2, _
        &HC4D3, &HC4D8, &HC4D9, &HC4DB, &HC4DC, &HC4DD, &HC4E8, &HC4EF, &HC4F1, &HC4F3, &HC4FA, &HC4FB, _
        &HC5A3, &HC5A7, &HC5AB, &HC5AE, &HC5AF, &HC5B0, &HC5B2, &HC5B6, &HC5B7, &HC5BE, &HC5C4, &HC5CA, _
        &HC5D2, &HC5D7, &HC5DE, &HC5E7, &HC5E9, &HC5F7, &HC6AA, &HC6AE, &HC6B2, &HC6B4, &HC6B9, &HC6C2, _
        &HC6CB, &HC6DA, &HC6FE, &HC7A3, &HC7B9, &HC7C1, &HC7D0, &HC7D5, &HC7E0, &HC7ED, &HC7EF, &HC7F7, _
        &HC8A6, &HC8B1, &HC8B9, &HC8BB, &HC8BF, &HC8C4, &HC8C7, &HC8C9, &HC8D3, &HC8D5, &HC8D6, &HC8E0, _
        &HC8E3, &HC8ED, &HC8EF, &HC8F2, &HC8F4, &HC8F6, &HC8F9, &HC8FD, &HC9A3, &HC9A6, &HC9AA, &HC9AD, _
        &HC9AE, &HC9AF, &HC9B8, &HC9BA, &HC9CA, &HC9D2, &HC9DD, &HC9E9, &HC9F9, &HCAA6, &HCAD5, &HCADF, _
        &HCBA2, &HCBA4, &HCBA8, &HCBAA, &HCBAD, &HCBB1, &HCBB5, &HCBB9, &HCBC9, &HCBD1, &HCBD4, &HCBE1, _
        &HCBE4, &HCBEF, &HCBF2, &HCBFA, &HCCA5, &HCCAE, &HCCC0, &HCCCD, &HCCD8, &HCCD9, &HCCDD, &HCCEC, _
        &HCCF4, &HCCF9, &HCCFC, &HCDA8, &HCDB5, &HCDB9, &HCDC4, &HCDC6, &HCDCC, &HCDCF, &HCDDA, &HCDE1, _
        &HCDE3, &HCDF4, &HCDFE, &HCEC1, &HCECB, &HCECE, &HCED7, &HCEF4, &HCFB9, &HCFC6, &HCFE0, &HCFF4, _
        &HD0A8, &HD0BD, &HD0C7, &HD0D6, &HD0DD, &HD0E6, &HD0F9, &HD1A5, &HD1AB, &HD1B9, &HD1C9, &HD1EA, _
        &HD1FB, &HD2AC, &HD2BB, &HD2F0, &HD3A2, &HD3B4, &HD3B5, &HD3C4, &HD3D9, &HD4A7, &HD4BB, &HD4C5, _
        &HD4D1, &HD4D4, &HD4DB, &HD4DF, &HD4E2, &HD4F0, &HD4F4, &HD4F5, &HD4F6, &HD4FA, &HD5AA, &HD5B0, _
        &HD5C1, &HD5D0, &HD5DA, &HD5E4, &HD5F4, &HD6A5, &HD6D0, &HD6DB, &HD6E9, &HD7A5, &HD7A7, &HD7A8, _
        &HD7AE, &HD7B5, &HD7BB, &HD7BD, &HD7C8, &HD7D7, &HD7DE, &HD7E2, &HD7EA, &HD7EC, &HD7F0, &HD7F2}
    ''' <summary>
    ''' Entry i names the syllable whose first code is _pyCodes(i), so both lists must keep the same
    ''' order and length. A double space in this text would make Split yield an empty entry and
    ''' shift every later name by one. The letter ü is written as v, as in lv and nv.
    ''' </summary>
    Private Shared ReadOnly _pyNames() As String = ( _
        "a ai an ang ao ba bai ban bang bao bei ben beng bi bian biao bie bin bing bo bu ca cai can cang " & _
        "cao ce ceng cha chai chan chang chao che chen cheng chi chong chou chu chuai chuan chuang chui " & _
        "chun chuo ci cong cou cu cuan cui cun cuo da dai dan dang dao de deng di dian diao die ding diu " & _
        "dong dou du duan dui dun duo e en er fa fan fang fei fen feng fo fou fu ga gai gan gang gao ge " & _
        "gei gen geng gong gou gu gua guai guan guang gui gun guo ha hai han hang hao he hei hen heng " & _
        "hong hou hu hua huai huan huang hui hun huo ji jia jian jiang jiao jie jin jing jiong jiu ju " & _
        "juan jue jun ka kai kan kang kao ke ken keng kong kou ku kua kuai kuan kuang kui kun kuo la lai " & _
        "lan lang lao le lei leng li lia lian liang liao lie lin ling liu long lou lu lv luan lue lun luo " & _
        "ma mai man mang mao me mei men meng mi mian miao mie min ming miu mo mou mu na nai nan nang nao " & _
        "ne nei nen neng ni nian niang niao nie nin ning niu nong nu nv nuan nue nuo o ou pa pai pan pang " & _
        "pao pei pen peng pi pian piao pie pin ping po pu qi qia qian qiang qiao qie qin qing qiong qiu " & _
        "qu quan que qun ran rang rao re ren reng ri rong rou ru ruan rui run ruo sa sai san sang sao se " & _
        "sen seng sha shai shan shang shao she shen sheng shi shou shu shua shuai shuan shuang shui shun " & _
        "shuo si song sou su suan sui sun suo ta tai tan tang tao te teng ti tian tiao tie ting tong tou " & _
        "tu tuan tui tun tuo wa wai wan wang wei wen weng wo wu xi xia xian xiang xiao xie xin xing xiong " & _
        "xiu xu xuan xue xun ya yan yang yao ye yi yin ying yo yong you yu yuan yue yun za zai zan zang " & _
        "zao ze zei zen zeng zha zhai zhan zhang zhao zhe zhen zheng zhi zhong zhou zhu zhua zhuai zhuan " & _
        "zhuang zhui zhun zhuo zi zong zou zu zuan zui zun zuo").Split(" "c)
    ''' <summary>
    ''' _pyCodes holds only the code where each syllable starts, so this upper bound is needed to
    ''' close the last syllable's range. Codes above it, including second-level characters, are left
    ''' unconverted.
    ''' </summary>
    Const _lastLevel1Code As Integer = &HD7F9

    ''' <summary>
    ''' Gives each first-level Chinese character as its pinyin, joined with nothing between; every
    ''' other character stays as it is.
    ''' </summary>
    Public Function getAllPY(ByVal inString As String) As String
        ' The encoding is looked up on every call. Each character is encoded on its own, so the
        ' result for one character never depends on its neighbours.
        Dim gb2312 As Encoding = Encoding.GetEncoding("gb2312")
        Dim sb As New StringBuilder
        ' inString must not be Nothing, since For Each over it would throw; an empty string gives
        ' an empty result. Each Char is one UTF-16 unit.
        For Each c As Char In inString
            Dim aByte() As Byte = gb2312.GetBytes(c)
            Dim iCode As Integer = 0
            ' Only a two-byte result is read as a code. One-byte output such as ASCII keeps iCode
            ' at zero, which is below _pyCodes(0), so that character is copied unchanged.
            If aByte.Length = 2 Then
                ' The lead byte is the high half: bytes B0 and A3 give &HB0A3. Byte times the
                ' Integer 256 is computed as Integer, so this cannot overflow.
                iCode = aByte(0) * 256 + aByte(1)
            End If
            ' Both bounds come from the table: anything below its first entry or above the last
            ' first-level code is left as it is.
            If iCode >= _pyCodes(0) AndAlso iCode <= _lastLevel1Code Then
                ' Scanning down from the last entry finds the last start that is not above iCode.
                ' Because iCode is at least _pyCodes(0), the loop stops at index 0 at the latest,
                ' and i never goes negative. This relies on _pyCodes rising strictly.
                Dim i As Integer = _pyCodes.Length - 1
                ' For iCode = &HB0A2, every entry from &HB0A3 up is larger, so i falls to 0 and
                ' the name is "a". &HB0A3 itself stops at index 1, "ai".
                While _pyCodes(i) > iCode
                    i -= 1
                End While
                ' Names are added with no separator, so two characters read as zhong and guo give
                ' "zhongguo".
                sb.Append(_pyNames(i))
            Else
                ' Digits, Latin letters, punctuation and second-level characters pass through here
                ' as the original Char, not as their bytes.
                sb.Append(c)
            End If
        Next
        Return sb.ToString
    End Function
End Class
