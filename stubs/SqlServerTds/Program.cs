// Stand-in for SQL Server, which can't be had here: a TDS 7.4 front on 127.0.0.1:1433 that hands
// every statement to MariaDB. Each SQL Server database is the MariaDB database of the same name
// (the login's database). It answers PRELOGIN with encryption not supported, accepts any LOGIN7,
// runs SQL batches after TSql.Rewrite, runs stored procedure calls (RPC) as CALL, and sends back
// result sets, row counts and MariaDB's errors as SQL Server would.
// Usage: SqlServerTds [MariaDB connection string without a database]
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using MySqlConnector;

namespace SqlServerTds
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            string mariaDb = args.Length > 0 ? args[0] : "Server=127.0.0.1;Port=3306;User ID=facturacion;Password=facturacion";
            TcpListener listener = new TcpListener(IPAddress.Loopback, 1433);
            listener.Start();
            Console.WriteLine("SqlServerTds listening on 127.0.0.1:1433");
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => new Sesion(client, mariaDb).Atender()) { IsBackground = true }.Start();
            }
        }
    }

    /// <summary>One client connection and its MariaDB connection.</summary>
    public class Sesion
    {
        private const int TamanoPaquete = 4096;
        private readonly TcpClient cliente;
        private readonly NetworkStream red;
        private readonly string mariaDb;
        private MySqlConnection conexion;

        public Sesion(TcpClient cliente, string mariaDb)
        {
            this.cliente = cliente;
            this.red = cliente.GetStream();
            this.mariaDb = mariaDb;
        }

        public void Atender()
        {
            try
            {
                byte tipo;
                byte[] mensaje;
                while ((mensaje = LeerMensaje(out tipo)) != null)
                {
                    switch (tipo)
                    {
                        case 0x12: Enviar(0x04, Tds.PreloginRespuesta()); break;
                        case 0x10: Login(mensaje); break;
                        case 0x01: Responder(() => Lote(mensaje)); break;
                        case 0x03: Responder(() => Rpc(mensaje)); break;
                        case 0x06: Enviar(0x04, Tds.Done(0x20, 0, 0)); break;
                        default: Enviar(0x04, Tds.Error("Tipo de paquete TDS no soportado: " + tipo, 0, true)); break;
                    }
                }
            }
            catch (IOException) { }
            finally
            {
                conexion?.Dispose();
                cliente.Close();
            }
        }

        private void Login(byte[] login)
        {
            string baseDatos = Tds.LeerUcs2(login, BitConverter.ToUInt16(login, 68), BitConverter.ToUInt16(login, 70));
            TdsEscritor w = new TdsEscritor();
            try
            {
                conexion = new MySqlConnection(mariaDb + ";Database=" + baseDatos + ";AllowUserVariables=true;TreatTinyAsBoolean=false");
                conexion.Open();
            }
            catch (MySqlException ex)
            {
                // Any failure to open MariaDB, including an unknown database, answers as login
                // failure 18456; SQL Server reports an unknown database with a different error.
                Enviar(0x04, Tds.Error(ex.Message, 18456, true));
                return;
            }
            w.EnvChange(1, baseDatos, "master");
            w.EnvChangeCollation();
            // The packet size is fixed at 4096 whatever size LOGIN7 asks for, while SQL Server
            // grants the client's requested size within its limits.
            w.EnvChange(4, TamanoPaquete.ToString(), "4096");
            w.LoginAck();
            w.Done(0, 0, 0);
            Enviar(0x04, w.ToArray());
        }

        /// <summary>Runs a request; a MariaDB error, or a form not supported, becomes the answer's ERROR token.</summary>
        private void Responder(Func<byte[]> trabajo)
        {
            byte[] respuesta;
            try
            {
                respuesta = trabajo();
            }
            catch (Exception ex) when (ex is MySqlException || ex is NotSupportedException)
            {
                respuesta = Tds.Error(ex.Message, (ex as MySqlException)?.Number ?? 50000, true);
            }
            Enviar(0x04, respuesta);
        }

        private byte[] Lote(byte[] mensaje)
        {
            int cabeceras = BitConverter.ToInt32(mensaje, 0);
            string sql = TSql.Rewrite(Encoding.Unicode.GetString(mensaje, cabeceras, mensaje.Length - cabeceras));
            using MySqlCommand cmd = new MySqlCommand(sql, conexion);
            TdsEscritor w = new TdsEscritor();
            EscribirResultados(cmd, w, 0xFD);
            return w.ToArray();
        }

        private byte[] Rpc(byte[] mensaje)
        {
            int p = BitConverter.ToInt32(mensaje, 0);
            int largoNombre = BitConverter.ToUInt16(mensaje, p);
            p += 2;
            if (largoNombre == 0xFFFF)
                throw new NotSupportedException("Solo se soportan llamadas a procedimientos por nombre");
            string procedimiento = Tds.LeerUcs2(mensaje, p, largoNombre);
            p += largoNombre * 2 + 2;

            Dictionary<string, object> valores = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            while (p < mensaje.Length)
            {
                string nombre = Tds.LeerUcs2(mensaje, p + 1, mensaje[p]).TrimStart('@');
                p += 1 + mensaje[p] * 2;
                byte estado = mensaje[p++];
                object valor = Tds.LeerValor(mensaje, ref p);
                // Parameters sent with the default-value status bit are dropped and so bound as
                // NULL below, where SQL Server would use the procedure's declared default.
                if ((estado & 0x02) == 0)
                    valores[nombre] = valor;
            }

            List<string> parametros = new List<string>();
            using (MySqlCommand meta = new MySqlCommand("select parameter_name from information_schema.parameters where specific_schema = database() and specific_name = @nombre and routine_type = 'PROCEDURE' order by ordinal_position", conexion))
            {
                meta.Parameters.AddWithValue("@nombre", procedimiento);
                using MySqlDataReader r = meta.ExecuteReader();
                while (r.Read())
                    parametros.Add(r.GetString(0));
            }

            using MySqlCommand cmd = new MySqlCommand("call `" + procedimiento.Replace("`", "``") + "`(" + string.Join(", ", parametros.Select((_, i) => "@p" + i)) + ")", conexion);
            for (int i = 0; i < parametros.Count; i++)
                cmd.Parameters.AddWithValue("@p" + i, valores.TryGetValue(parametros[i], out object v) ? v : DBNull.Value);

            TdsEscritor w = new TdsEscritor();
            EscribirResultados(cmd, w, 0xFF);
            // Return status is always 0, where SQL Server sends the procedure's RETURN value.
            w.ReturnStatus(0);
            w.Done(0, 0, 0, 0xFE);
            return w.ToArray();
        }

        /// <summary>Each result set as COLMETADATA and ROW tokens, each followed by its DONE.</summary>
        private static void EscribirResultados(MySqlCommand cmd, TdsEscritor w, byte tokenDone)
        {
            using MySqlDataReader r = cmd.ExecuteReader();
            do
            {
                long filas = 0;
                if (r.FieldCount > 0)
                {
                    Columna[] columnas = Columna.De(r);
                    w.ColMetadata(columnas);
                    while (r.Read())
                    {
                        w.Fila(columnas, r);
                        filas++;
                    }
                }
                else
                    filas = Math.Max(r.RecordsAffected, 0);
                w.Done(0x11, filas, (ushort)(r.FieldCount > 0 ? 0xC1 : 0), tokenDone);
            } while (r.NextResult());
            if (tokenDone == 0xFD)
                w.UltimoDoneFinal();
        }

        private byte[] LeerMensaje(out byte tipo)
        {
            MemoryStream mensaje = new MemoryStream();
            byte[] cabecera = new byte[8];
            tipo = 0;
            while (true)
            {
                if (!LeerTodo(cabecera)) return null;
                tipo = cabecera[0];
                byte[] cuerpo = new byte[(cabecera[2] << 8 | cabecera[3]) - 8];
                if (!LeerTodo(cuerpo)) return null;
                mensaje.Write(cuerpo, 0, cuerpo.Length);
                if ((cabecera[1] & 0x01) != 0) return mensaje.ToArray();
            }
        }

        private bool LeerTodo(byte[] destino)
        {
            int leidos = 0;
            while (leidos < destino.Length)
            {
                int n = red.Read(destino, leidos, destino.Length - leidos);
                if (n == 0) return false;
                leidos += n;
            }
            return true;
        }

        private void Enviar(byte tipo, byte[] datos)
        {
            int maximo = TamanoPaquete - 8;
            byte idPaquete = 1;
            for (int p = 0; p == 0 || p < datos.Length; p += maximo)
            {
                int n = Math.Min(maximo, datos.Length - p);
                byte[] paquete = new byte[n + 8];
                paquete[0] = tipo;
                paquete[1] = (byte)(p + n >= datos.Length ? 0x01 : 0x00);
                paquete[2] = (byte)((n + 8) >> 8);
                paquete[3] = (byte)(n + 8);
                paquete[6] = idPaquete++;
                Array.Copy(datos, p, paquete, 8, n);
                red.Write(paquete, 0, paquete.Length);
            }
        }
    }
}
