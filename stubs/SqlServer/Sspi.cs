// Stands in for the Windows sign-in that SQL Server does for Integrated Security: the client's SPNEGO/NTLM
// NEGOTIATE gets an NTLM CHALLENGE, and the AUTHENTICATE that follows names the login (DOMAIN\user). There are no
// Windows accounts here, so the response is not checked against a password.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace SqlServerStandIn
{
    internal static class Sspi
    {
        private static readonly byte[] Signature = Encoding.ASCII.GetBytes("NTLMSSP\0");
        private static readonly byte[] NtlmOid = { 0x06, 0x0A, 0x2B, 0x06, 0x01, 0x04, 0x01, 0x82, 0x37, 0x02, 0x02, 0x0A };

        /// <summary>The answer to the login's token: an NTLM CHALLENGE (in SPNEGO when the client used it).</summary>
        public static byte[] Challenge(byte[] token)
        {
            // Only tokens that contain an NTLMSSP message are accepted, so a Kerberos token inside
            // SPNEGO is refused with error 18452 here. SQL Server on Windows can accept Kerberos
            // through SPNEGO.
            int at = Find(token);
            if (at < 0 || BitConverter.ToInt32(token, at + 8) != 1)
            {
                throw new SqlError(18452, "Login failed. The login is from an untrusted domain and cannot be used with Integrated authentication.", 14);
            }
            // The domain names in the challenge are fixed as WORKGROUP here. Windows reports the
            // machine's own domain or workgroup.
            const string domain = "WORKGROUP";
            string computer = Environment.MachineName.ToUpperInvariant();
            var info = new MemoryStream();
            AvPair(info, 2, Encoding.Unicode.GetBytes(domain));
            AvPair(info, 1, Encoding.Unicode.GetBytes(computer));
            AvPair(info, 4, Encoding.Unicode.GetBytes(domain));
            AvPair(info, 3, Encoding.Unicode.GetBytes(computer));
            AvPair(info, 7, BitConverter.GetBytes(DateTime.UtcNow.ToFileTimeUtc()));
            AvPair(info, 0, new byte[0]);
            byte[] name = Encoding.Unicode.GetBytes(domain);
            byte[] targetInfo = info.ToArray();

            const uint flags = 0x00000001 | 0x00000004 | 0x00000010 | 0x00000020 | 0x00000200 | 0x00008000 | 0x00010000
                | 0x00080000 | 0x00800000 | 0x02000000 | 0x20000000 | 0x40000000 | 0x80000000;
            var m = new MemoryStream();
            var w = new BinaryWriter(m);
            w.Write(Signature);
            w.Write(2);
            w.Write((short)name.Length); w.Write((short)name.Length); w.Write(56);
            w.Write(flags);
            var challenge = new byte[8];
            new Random().NextBytes(challenge);
            w.Write(challenge);
            w.Write(0L);
            w.Write((short)targetInfo.Length); w.Write((short)targetInfo.Length); w.Write(56 + name.Length);
            w.Write(new byte[] { 6, 1, 0xB1, 0x1D, 0, 0, 0, 0x0F });
            w.Write(name);
            w.Write(targetInfo);
            byte[] ntlm = m.ToArray();
            if (at == 0)
            {
                return ntlm;
            }
            // SPNEGO NegTokenResp: negState accept-incomplete, supportedMech NTLMSSP, responseToken
            byte[] body = Der(0x30, new byte[] { 0xA0, 0x03, 0x0A, 0x01, 0x01 }
                .Concat(Der(0xA1, NtlmOid))
                .Concat(Der(0xA2, Der(0x04, ntlm))).ToArray());
            return Der(0xA1, body);
        }

        /// <summary>The login (DOMAIN\user) named by the client's AUTHENTICATE message.</summary>
        public static string User(byte[] token)
        {
            int at = Find(token);
            if (at < 0 || BitConverter.ToInt32(token, at + 8) != 3)
            {
                throw new SqlError(18452, "Login failed. The login is from an untrusted domain and cannot be used with Integrated authentication.", 14);
            }
            bool unicode = (BitConverter.ToUInt32(token, at + 60) & 1) != 0;
            string Field(int offset)
            {
                int length = BitConverter.ToUInt16(token, at + offset);
                int start = at + BitConverter.ToInt32(token, at + offset + 4);
                return (unicode ? Encoding.Unicode : Encoding.ASCII).GetString(token, start, length);
            }
            string user = Field(36);
            if (user.Length == 0)
            {
                throw new SqlError(18456, "Login failed for user ''.", 14);
            }
            string domain = Field(28);
            return domain.Length == 0 ? user : domain + "\\" + user;
        }

        private static int Find(byte[] token)
        {
            for (int i = 0; i + Signature.Length + 4 <= token.Length; i++)
            {
                if (token.Skip(i).Take(Signature.Length).SequenceEqual(Signature))
                {
                    return i;
                }
            }
            return -1;
        }

        private static void AvPair(MemoryStream s, short id, byte[] value)
        {
            s.Write(BitConverter.GetBytes(id));
            s.Write(BitConverter.GetBytes((short)value.Length));
            s.Write(value);
        }

        private static byte[] Der(byte tag, byte[] content)
        {
            var r = new List<byte> { tag };
            if (content.Length < 0x80)
            {
                r.Add((byte)content.Length);
            }
            else if (content.Length < 0x100)
            {
                r.Add(0x81);
                r.Add((byte)content.Length);
            }
            else
            {
                r.Add(0x82);
                r.Add((byte)(content.Length >> 8));
                r.Add((byte)content.Length);
            }
            r.AddRange(content);
            return r.ToArray();
        }
    }
}
