// Part of the SQL Server stand-in: the TDS tokens that it reads and writes.
using System;
using System.Data;
using System.IO;
using System.Numerics;
using System.Text;
using MySqlConnector;

namespace SqlServerTds
{
    public static class Tds
    {
        /// <summary>SQL_Latin1_General_CP1_CI_AS.</summary>
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

        public static byte[] PreloginRespuesta()
        {
            // VERSION, ENCRYPTION (2: not supported), INSTOPT, THREADID, MARS, terminator.
            byte[] datos = { 0x0F, 0x00, 0x07, 0xD0, 0x00, 0x00, 0x02, 0x00, 0x00, 0x00, 0x00, 0x00 };
            TdsEscritor w = new TdsEscritor();
            int offset = 5 * 5 + 1;
            int[] largos = { 6, 1, 1, 4, 0 };
            for (int i = 0; i < 4; i++)
            {
                w.Byte((byte)i);
                w.UInt16BE(offset);
                w.UInt16BE(largos[i]);
                offset += largos[i];
            }
            w.Byte(4); w.UInt16BE(offset); w.UInt16BE(1);
            w.Byte(0xFF);
            w.Bytes(datos);
            w.Byte(0);
            return w.ToArray();
        }

        public static byte[] Done(ushort estado, long filas, ushort comando, byte token = 0xFD)
        {
            TdsEscritor w = new TdsEscritor();
            w.Done(estado, filas, comando, token);
            return w.ToArray();
        }

        /// <summary>
        /// Severity is always 16, state 1 and line number 1, with a fixed server name and an empty
        /// procedure name, whatever the error; SQL Server reports the values that belong to the
        /// actual error.
        /// </summary>
        public static byte[] Error(string mensaje, int numero, bool conDone)
        {
            TdsEscritor cuerpo = new TdsEscritor();
            cuerpo.Int32(numero);
            cuerpo.Byte(1);
            cuerpo.Byte(16);
            cuerpo.UInt16(mensaje.Length);
            cuerpo.Ucs2(mensaje);
            cuerpo.BVarchar("SqlServerTds");
            cuerpo.BVarchar("");
            cuerpo.Int32(1);
            byte[] c = cuerpo.ToArray();
            TdsEscritor w = new TdsEscritor();
            w.Byte(0xAA);
            w.UInt16(c.Length);
            w.Bytes(c);
            if (conDone) w.Bytes(Done(0x02, 0, 0));
            return w.ToArray();
        }

        public static string LeerUcs2(byte[] datos, int offset, int caracteres)
        {
            return Encoding.Unicode.GetString(datos, offset, caracteres * 2);
        }

        /// <summary>Reads an RPC parameter's TYPE_INFO and value, as SqlClient sends them.</summary>
        public static object LeerValor(byte[] d, ref int p)
        {
            byte tipo = d[p++];
            switch (tipo)
            {
                case 0x26: case 0x68: case 0x6D: case 0x6F:
                {
                    p++;
                    int n = d[p++];
                    int i = p;
                    p += n;
                    if (n == 0) return DBNull.Value;
                    if (tipo == 0x68) return d[i] != 0;
                    if (tipo == 0x6D) return n == 4 ? BitConverter.ToSingle(d, i) : BitConverter.ToDouble(d, i);
                    if (tipo == 0x6F)
                        return n == 4
                            ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(d, i)).AddMinutes(BitConverter.ToUInt16(d, i + 2))
                            : new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(d, i)).AddMilliseconds(BitConverter.ToUInt32(d, i + 4) * 10 / 3.0);
                    return n == 1 ? d[i] : n == 2 ? BitConverter.ToInt16(d, i) : n == 4 ? BitConverter.ToInt32(d, i) : (object)BitConverter.ToInt64(d, i);
                }
                case 0x6A: case 0x6C:
                {
                    byte escala = d[p + 2];
                    p += 3;
                    int n = d[p++];
                    int i = p;
                    p += n;
                    if (n == 0) return DBNull.Value;
                    byte[] magnitud = new byte[n];
                    Array.Copy(d, i + 1, magnitud, 0, n - 1);
                    decimal valor = (decimal)new BigInteger(magnitud) / (decimal)Math.Pow(10, escala);
                    return d[i] == 1 ? valor : -valor;
                }
                case 0x2A:
                {
                    byte escala = d[p++];
                    int n = d[p++];
                    int i = p;
                    p += n;
                    if (n == 0) return DBNull.Value;
                    long tiempo = 0;
                    for (int k = n - 4; k >= 0; k--) tiempo = tiempo << 8 | d[i + k];
                    int dias = d[i + n - 3] | d[i + n - 2] << 8 | d[i + n - 1] << 16;
                    return new DateTime(1, 1, 1).AddDays(dias).AddTicks(tiempo * (long)Math.Pow(10, 7 - escala));
                }
                case 0xE7: case 0xA7: case 0xEF: case 0xAF:
                {
                    int maximo = BitConverter.ToUInt16(d, p);
                    p += 2 + 5;
                    Encoding codificacion = tipo == 0xE7 || tipo == 0xEF ? Encoding.Unicode : Encoding.Latin1;
                    if (maximo == 0xFFFF)
                    {
                        long total = BitConverter.ToInt64(d, p);
                        p += 8;
                        if (total == -1) return DBNull.Value;
                        MemoryStream texto = new MemoryStream();
                        int trozo;
                        while ((trozo = BitConverter.ToInt32(d, p)) != 0)
                        {
                            texto.Write(d, p + 4, trozo);
                            p += 4 + trozo;
                        }
                        p += 4;
                        return codificacion.GetString(texto.ToArray());
                    }
                    int n = BitConverter.ToUInt16(d, p);
                    p += 2;
                    if (n == 0xFFFF) return DBNull.Value;
                    p += n;
                    return codificacion.GetString(d, p - n, n);
                }
                // Any other parameter type, such as binary data or a table-valued parameter,
                // throws here, while SQL Server accepts those types from SqlClient.
                default:
                    throw new NotSupportedException("Tipo de parámetro TDS no soportado: 0x" + tipo.ToString("X2"));
            }
        }
    }

    /// <summary>A result column: its name and the TDS type that carries it.</summary>
    public class Columna
    {
        public string Nombre;
        public byte Tipo;
        public byte Largo;
        public byte Escala;

        public static Columna[] De(MySqlDataReader r)
        {
            DataTable esquema = r.GetSchemaTable();
            Columna[] columnas = new Columna[r.FieldCount];
            for (int i = 0; i < columnas.Length; i++)
            {
                Type t = r.GetFieldType(i);
                Columna c = new Columna { Nombre = r.GetName(i) };
                if (t == typeof(long) || t == typeof(ulong) || t == typeof(uint)) { c.Tipo = 0x26; c.Largo = 8; }
                else if (t == typeof(int) || t == typeof(short) || t == typeof(ushort) || t == typeof(byte) || t == typeof(sbyte)) { c.Tipo = 0x26; c.Largo = 4; }
                else if (t == typeof(decimal)) { c.Tipo = 0x6A; c.Largo = 17; c.Escala = (byte)Math.Min(38, Convert.ToInt32(esquema.Rows[i]["NumericScale"] is DBNull ? 0 : esquema.Rows[i]["NumericScale"])); }
                else if (t == typeof(double) || t == typeof(float)) { c.Tipo = 0x6D; c.Largo = 8; }
                else if (t == typeof(bool)) { c.Tipo = 0x68; c.Largo = 1; }
                else if (t == typeof(DateTime)) { c.Tipo = 0x6F; c.Largo = 8; }
                else { c.Tipo = 0xE7; }
                columnas[i] = c;
            }
            return columnas;
        }
    }

    public class TdsEscritor
    {
        private readonly MemoryStream m = new MemoryStream();
        private long ultimoDone = -1;

        public void Byte(byte b) => m.WriteByte(b);
        public void Bytes(byte[] b) => m.Write(b, 0, b.Length);
        public void UInt16(int v) { Byte((byte)v); Byte((byte)(v >> 8)); }
        public void UInt16BE(int v) { Byte((byte)(v >> 8)); Byte((byte)v); }
        public void Int32(int v) => m.Write(BitConverter.GetBytes(v), 0, 4);
        public void Int64(long v) => m.Write(BitConverter.GetBytes(v), 0, 8);
        public void Ucs2(string s) { byte[] b = Encoding.Unicode.GetBytes(s); m.Write(b, 0, b.Length); }
        public void BVarchar(string s) { Byte((byte)s.Length); Ucs2(s); }
        public byte[] ToArray() => m.ToArray();

        public void Done(ushort estado, long filas, ushort comando, byte token = 0xFD)
        {
            ultimoDone = m.Length;
            Byte(token);
            UInt16(estado);
            UInt16(comando);
            Int64(filas);
        }

        /// <summary>Clears DONE_MORE in the last DONE token written.</summary>
        public void UltimoDoneFinal()
        {
            if (ultimoDone < 0) return;
            byte[] b = m.GetBuffer();
            b[ultimoDone + 1] &= 0xFE;
        }

        public void EnvChange(byte tipo, string nuevo, string viejo)
        {
            Byte(0xE3);
            UInt16(3 + 2 * (nuevo.Length + viejo.Length));
            Byte(tipo);
            BVarchar(nuevo);
            BVarchar(viejo);
        }

        public void EnvChangeCollation()
        {
            Byte(0xE3);
            UInt16(8);
            Byte(7);
            Byte(5);
            m.Write(Tds.Collation, 0, 5);
            Byte(0);
        }

        public void LoginAck()
        {
            const string programa = "Microsoft SQL Server";
            Byte(0xAD);
            UInt16(1 + 4 + 1 + programa.Length * 2 + 4);
            Byte(1);
            Byte(0x74); Byte(0x00); Byte(0x00); Byte(0x04);
            BVarchar(programa);
            Byte(16); Byte(0); Byte(0); Byte(0);
        }

        public void ReturnStatus(int estado)
        {
            Byte(0x79);
            Int32(estado);
        }

        public void ColMetadata(Columna[] columnas)
        {
            Byte(0x81);
            UInt16(columnas.Length);
            foreach (Columna c in columnas)
            {
                Int32(0);
                UInt16(0x01);
                Byte(c.Tipo);
                if (c.Tipo == 0xE7)
                {
                    // Every text column is declared with the same 8000-byte maximum, whatever the
                    // source column's length, where SQL Server describes each column with its own
                    // declared length.
                    UInt16(8000);
                    m.Write(Tds.Collation, 0, 5);
                }
                else
                {
                    Byte(c.Largo);
                    // Every decimal column is declared with precision 38, whatever its source
                    // column's precision, where SQL Server reports each column's own precision.
                    if (c.Tipo == 0x6A) { Byte(38); Byte(c.Escala); }
                }
                BVarchar(c.Nombre);
            }
        }

        public void Fila(Columna[] columnas, MySqlDataReader r)
        {
            Byte(0xD1);
            for (int i = 0; i < columnas.Length; i++)
            {
                Columna c = columnas[i];
                object v = r.GetValue(i);
                if (v is DBNull)
                {
                    if (c.Tipo == 0xE7) UInt16(0xFFFF); else Byte(0);
                    continue;
                }
                switch (c.Tipo)
                {
                    case 0x26:
                        Byte(c.Largo);
                        if (c.Largo == 8) Int64(Convert.ToInt64(v)); else Int32(Convert.ToInt32(v));
                        break;
                    case 0x6D:
                        Byte(8);
                        m.Write(BitConverter.GetBytes(Convert.ToDouble(v)), 0, 8);
                        break;
                    case 0x68:
                        Byte(1);
                        Byte((byte)(Convert.ToBoolean(v) ? 1 : 0));
                        break;
                    case 0x6A:
                    {
                        decimal d = Math.Round((decimal)v, c.Escala);
                        BigInteger magnitud = BigInteger.Abs(new BigInteger(d * (decimal)Math.Pow(10, c.Escala)));
                        byte[] b = new byte[16];
                        byte[] mb = magnitud.ToByteArray();
                        Array.Copy(mb, b, Math.Min(16, mb.Length));
                        Byte(17);
                        Byte((byte)(d < 0 ? 0 : 1));
                        m.Write(b, 0, 16);
                        break;
                    }
                    case 0x6F:
                    {
                        DateTime f = v is DateTime dt ? dt : Convert.ToDateTime(v);
                        TimeSpan desde = f - new DateTime(1900, 1, 1);
                        Byte(8);
                        Int32((int)Math.Floor(desde.TotalDays));
                        Int32((int)Math.Round(f.TimeOfDay.TotalMilliseconds * 3 / 10));
                        break;
                    }
                    default:
                    {
                        string s = Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture);
                        // Text longer than 4000 characters is cut to 4000 here; SQL Server returns
                        // the whole value.
                        if (s.Length > 4000) s = s.Substring(0, 4000);
                        UInt16(s.Length * 2);
                        Ucs2(s);
                        break;
                    }
                }
            }
        }
    }
}
