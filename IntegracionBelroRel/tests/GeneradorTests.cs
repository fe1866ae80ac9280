/*
 * End-to-end tests of the generator. Each test seeds documents in dms_smd_pos through the
 * prueba_documento and prueba_cambiar procedures, runs the built ElectronicoXML.exe under mono
 * with the same argument form Main parses, and reads the outcome back with prueba_estado.
 * Assertions look only at stored state, CUFE and notes, never at the process's exit code. The
 * tests share that database, fixed document ids and a logo file, so parallel test runs are turned
 * off for the assembly.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using HGInetFeAPI;
using Integracion;
using IntegracionBelroRel;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace IntegracionBelroRel.Tests
{
    /// <summary>The generator run as its own process, the way the window runs it, on documents that
    /// each test copies from the example ones (tests/datos.sql).</summary>
    public class GeneradorTests
    {
        private static readonly string Raiz = BuscarRaiz();
        private const string Pos = "Data Source=127.0.0.1;Initial Catalog=dms_smd_pos;User ID=facturacion;Password=facturacion";

        private static string BuscarRaiz()
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(dir, "db"))) dir = Path.GetDirectoryName(dir);
            return dir;
        }

        /// <summary>
        /// A fresh connection per call, closed even when Ejecutar throws; param is the flat
        /// name/value list ConexionBD expects.
        /// </summary>
        private static DataTable Proc(string procedimiento, params object[] param)
        {
            ConexionBD cnx = new ConexionBD(Pos);
            try { return cnx.Ejecutar(param, procedimiento); }
            finally { cnx.Close(); }
        }

        /// <summary>
        /// Seeds the document, then, only if campo is given, overwrites that one field; a null
        /// valor is sent as DBNull.
        /// </summary>
        private static void Documento(int id, int modelo, int estado, string campo = null, object valor = null)
        {
            Proc("prueba_documento", "nuevo", id, "modelo", modelo, "estado", estado);
            if (campo != null) Proc("prueba_cambiar", "id", id, "campo", campo, "valor", valor ?? DBNull.Value);
        }

        /// <summary>
        /// Throws when the procedure returns no row for that id.
        /// </summary>
        private static DataRow Estado(int id) => Proc("prueba_estado", "id", id).Rows[0];

        private static void Generador(string argumento)
        {
            // The generator must already be built in Release for net48.
            string exe = Path.Combine(Raiz, "IntegracionBelroRel/src/bin/Release/net48/ElectronicoXML.exe");
            // Only the two-minute wait is checked; the process's result is judged from the
            // database afterwards.
            using (Process p = Process.Start(new ProcessStartInfo("mono", "\"" + exe + "\" " + argumento) { WorkingDirectory = Raiz, UseShellExecute = false }))
                Assert.True(p.WaitForExit(120000), "the generator did not end");
        }

        [Fact]
        public void EmailIsValid_acepta_solo_una_direccion_completa()
        {
            Assert.True(Documentos.EmailIsValid("ventas.norte@empresa-uno.com.co"));
            Assert.False(Documentos.EmailIsValid("correo-no-valido"));
            // Two addresses separated by "; " count as invalid.
            Assert.False(Documentos.EmailIsValid("ana@ejemplo.com; luis@ejemplo.com"));
        }

        [Fact]
        public void NotaCredito_se_envia_y_registra_estado_proceso_cufe_y_nota()
        {
            // The document starts in state 6, the value the error tests expect, and is still
            // picked up and sent.
            Documento(101, 2, 6);
            Generador("101;DATABASE=dms_smd_pos");
            DataRow r = Estado(101);
            Assert.Equal(Ctl_Utilidades.ESTADO_ACEPTADO, Convert.ToInt32(r["id_estado"]));
            Assert.Equal(Ctl_Utilidades.PROCESO_ACEPTADO, Convert.ToInt32(r["id_proceso"]));
            // 96 lowercase hex digits are the 48 bytes of the SHA-384 hash that the stub returns
            // as CUFE.
            Assert.Matches("^[0-9a-f]{96}$", r["numero_autorizacion"].ToString());
            Assert.Equal("Documento aceptado", r["notas"]);
        }

        [Theory]
        [InlineData("Campo2", "Sin separador", "Campo Campo2 ")]
        [InlineData("Valor", null, "Campo Valor ")]
        public void NotaCredito_con_un_campo_malo_queda_en_error_y_las_anteriores_se_envian(string campo, string valor, string nota)
        {
            Documento(110, 2, 0);
            Documento(111, 2, 0, campo, valor);
            // Both notes go in one call as "110,111"; the bad second one must not keep the first
            // from being accepted.
            Generador("110|111;DATABASE=dms_smd_pos");
            Assert.Equal(Ctl_Utilidades.ESTADO_ACEPTADO, Convert.ToInt32(Estado(110)["id_estado"]));
            DataRow malo = Estado(111);
            Assert.Equal(6, Convert.ToInt32(malo["id_estado"]));
            Assert.StartsWith(nota, malo["notas"].ToString());
        }

        [Fact]
        public void NotaCredito_sin_logo_queda_en_error()
        {
            string logo = Path.Combine(Raiz, "db/logos/Logo_900123456.png");
            Documento(112, 2, 0);
            // The logo is restored in finally, so later tests get it back even when the
            // generator's wait assertion fails.
            File.Move(logo, logo + ".aparte");
            try { Generador("112;DATABASE=dms_smd_pos"); }
            finally { File.Move(logo + ".aparte", logo); }
            DataRow r = Estado(112);
            Assert.Equal(6, Convert.ToInt32(r["id_estado"]));
            Assert.StartsWith("Campo Facturador_Identificacion ", r["notas"].ToString());
        }

        [Theory]
        [InlineData("2024-09-15", "licencia no valida Serial de licencia no valido ")]
        [InlineData("2024-09-30", "licencia de prueba El periodo de prueba expiro por tiempo")]
        public void Factura_se_rechaza_por_licencia_en_su_propio_registro(string fecha, string nota)
        {
            // Only the fecha field differs between the two cases, and it alone decides which
            // license note is expected.
            Documento(120, 1, 0, "fecha", fecha);
            Generador("120;DATABASE=dms_smd_pos");
            DataRow r = Estado(120);
            Assert.Equal(6, Convert.ToInt32(r["id_estado"]));
            Assert.Equal(nota, r["notas"]);
        }

        [Fact]
        public void Menos_uno_envia_los_marcados_y_cero_los_pendientes()
        {
            Documento(130, 2, -1);
            Documento(131, 2, 0);
            // The "Initial Catalog=" form exercises Main's CATALOG branch instead of the DATABASE
            // one.
            Generador("-1;Initial Catalog=dms_smd_pos");
            Assert.Equal(Ctl_Utilidades.ESTADO_ACEPTADO, Convert.ToInt32(Estado(130)["id_estado"]));
            Assert.Equal(0, Convert.ToInt32(Estado(131)["id_estado"]));
            // The pending document 131, left untouched by "-1", is sent by "0".
            Generador("0;DATABASE=dms_smd_pos");
            Assert.Equal(Ctl_Utilidades.ESTADO_ACEPTADO, Convert.ToInt32(Estado(131)["id_estado"]));
        }
    }
}
