using System;
using System.Text;
using System.Collections;

internal partial class Base64Codec
{
    /// <summary>
    /// 将字节数组转换为Base64编码的字符串
    /// </summary>
    /// <param name="bytes">原始字节数组</param>
    /// <returns>经过Base64编码的字符串</returns>
    public string Encode(byte[] bytes)
    {
        StringBuilder bitBuilder = new StringBuilder();
        String bits = "";
        String chunk = "";
        StringBuilder result = new StringBuilder();
        for (int i = 0; i <= bytes.GetUpperBound(0); i++)
        {
            bitBuilder.Append(ToBinaryString(bytes[i]));
        }
        bits = bitBuilder.ToString();
        for (int i = 0; i < bits.Length; i += 6)
        {
            // When the bit count is not a multiple of 6, the last chunk holds fewer than 6 bits.
            if (i + 6 > bits.Length)
            {
                chunk = bits.Substring(i, bits.Length - i);
            }
            else
            {
                chunk = bits.Substring(i, 6);
            }
            result.Append(ToBase64Char(chunk));
        }
        return result.ToString();
    }

    /// <summary>
    /// Turns up to six bits into one Base64 character. A short last chunk is padded with zero
    /// bits and then with "A" characters to a whole group of four, because Decode takes no '='.
    /// </summary>
    private string ToBase64Char(string bits)
    {
        string padding = bits.Length == 2 ? "AA" : (bits.Length == 4 ? "A" : "");
        return "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/"[Convert.ToInt32(bits.PadRight(6, '0'), 2)] + padding;
    }

    /// <summary>
    /// 将一个Byte转为8位的二进制数
    /// </summary>
    /// <param name="value">要转换的字节</param>
    /// <returns>8位二进制字符串</returns>
    private string ToBinaryString(byte value)
    {
        string m = "";
        int x = 0;
        byte y = 0;
        // Repeated halving yields the bits lowest first, so each new bit is put in front. For
        // example, 5 gives "101".
        while (value > 0)
        {
            y = (byte)(value / 2);
            x = value - y * 2;
            m = x.ToString() + m;
            value = y;
        }
        // Left-padding makes every byte exactly 8 characters long. 5 becomes "00000101", and 0
        // skips the loop and becomes "00000000".
        m = "00000000" + m;
        return m.Substring(m.Length - 8);
    }

    /// <summary>
    /// 将经Base64编码的字符串转换为一个byte[]
    /// </summary>
    /// <param name="base64">Base64编码的字符串</param>
    /// <returns>解码后的字节数组</returns>
    public byte[] Decode(string base64)
    {
        int n = 0;
        int i = 0;
        int k = 0;
        String hex = "";
        ArrayList bytes;
        long size = 0;
        int ix = 0;
        int index = 0;

        base64 = base64.Replace("\r\n", "");
        base64 = base64.Replace("\t", "");
        base64 = base64.Replace(" ", "");

        n = base64.Length;
        bytes = new ArrayList(n);
        for (i = 0; i < n; i += 4)
        {
            //4个字为一组
            for (ix = 0; ix <= 3; ix++)
            {
                if (i + ix >= n)
                {
                    break;
                }
                // Each character maps to a 6-bit value through its position in the Base64
                // alphabet; '=' is not in it, so padded input throws here.
                index = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/".IndexOf(base64[i + ix]);
                if (index == -1) throw new Exception("Bad character In Base64 string.");
                // Four characters of 6 bits give 24 bits, or three bytes. For example, "TWFu" has
                // indices 19, 22, 5 and 46, so k becomes 0x4D616E.
                k = 64 * k + index;
            }
            // A short last group is shifted as if it were padded to four characters, and gives
            // one byte less than its character count: "TQ" gives 0x4D alone.
            int count = ix - 1;
            k <<= 6 * (4 - ix);

            //转为16进制进行处理
            //6位为1个单位
            hex = "000000" + k.ToString("X");
            // Six hex digits are kept, and a whole group yields three bytes. 0x4D616E gives 4D,
            // 61 and 6E.
            hex = hex.Substring(hex.Length - 6, 6);

            //每2字符为1字节
            for (ix = 0; ix < count; ix++)
            {
                bytes.Add(Convert.ToByte(hex.Substring(ix * 2, 2), 16));
                size++;
            }
        }
        //转为字节数组

        byte[] result = new byte[size];
        bytes.TrimToSize();
        bytes.CopyTo(result, 0);

        return result;
    }
}
