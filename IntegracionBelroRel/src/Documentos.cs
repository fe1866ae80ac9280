/*
 * Builds electronic invoices and credit notes from DataTable rows, sends them through
 * Ctl_Utilidades, and records each outcome with the stored procedure sp_fe_factura_confirmacion.
 * Each Enviar method first calls its Construir method. That method maps the header columns onto
 * the document model, fetches detail rows per document with sp_fe_facturaElectronica, and attaches
 * a logo file as base64. On the first failing row it logs state 6 for that row and returns what it
 * built so far. Construction also writes the instance fields numeroSerial and nitFacturador on
 * every row, and the send call then uses the last row's values. FormatearRespuestaYpeticion keeps
 * an indented JSON copy of a list in StrRespuesta.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography;
using System.Xml.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.IO;
using System.Text.RegularExpressions;
using System.Data;
using System.Configuration;
using System.Windows.Forms;
using HGInetFeAPI;
using System.Globalization;
using System.Drawing;
using HGInetFeAPI.ModeloServicio.Documentos;
using System.Drawing.Imaging;
using HGInetFeAPI.ModeloServicio;
using HGInetFeAPI.ModeloServicio.Respuesta;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Integracion;



namespace IntegracionBelroRel
{
   public class Documentos
   {
        /// <summary>
        /// Base address handed to both send calls; neither Enviar method takes an address of its
        /// own.
        /// </summary>
        private static string url_habilitacion = "https://habilitacion.belrorel.co/";


        /// <summary>
        /// Passed by ref to the Ctl_Utilidades send calls, so after EnviarFactura or
        /// EnviarNotaCredito this field and StrPeticion hold whatever that call assigned to them;
        /// before any send they are null.
        /// </summary>
        public string StrTiempoPet;
        public string StrPeticion;
        public bool EstadoRespuesta = false;
        /// <summary>
        /// Written by both Construir methods on every row and read by the send calls. A batch whose
        /// rows carry different issuer identifications or serials is sent with the values of the
        /// last row that was built.
        /// </summary>
        public string nitFacturador;
        public string numeroSerial;


        /// <summary>
        /// Runs construction, send and write-back in that order. If construction yields no
        /// documents (empty table, or the first row failed), nothing is sent and the only database
        /// write is the failure note that construction itself logged.
        /// </summary>
        public void EnviarFactura(string BasedeDatos, DataTable dt)
        {

            // Replaced by the send result; it stays empty only if no documents were built.
            List<DocumentoRespuesta> resultadoLista = new List<DocumentoRespuesta>();
            List<Factura> listado = ConstruirFactura(BasedeDatos, dt);
            if (listado != null && listado.Count > 0)
            {
             
                // Called before the send, so StrRespuesta ends up holding the JSON of the
                // documents as sent, not of the responses.
                FormatearRespuestaYpeticion(listado);
                // Relies on numeroSerial and nitFacturador having been set by ConstruirFactura
                // just above; the response list returned here drives the write-back loop.
                resultadoLista = Ctl_Utilidades.EnviarFactura(url_habilitacion,numeroSerial, nitFacturador, listado, ref  this.StrPeticion, ref this.StrTiempoPet);
             
                // Responses are recorded on the connection named FacElectronica in the
                // configuration, not on BasedeDatos. If one Ejecutar call throws, the finally
                // block still closes the connection, and the responses after it are not recorded.
                ConexionBD conexBD = new ConexionBD(ConfigurationManager.ConnectionStrings["FacElectronica"].ConnectionString);
                try
                {

                    foreach (DocumentoRespuesta doc in resultadoLista)
                    {
                        
                        // Parameters alternate name and value. When a response has no Error the
                        // notes are an empty string; otherwise they carry the error message
                        // alongside the returned state, process id, reception date and CUFE.
                        object[] param = new object[]{"id", doc.CodigoRegistro,"id_estado",doc.IdEstado,
                                                     "id_proceso", doc.IdProceso,"fecha",Convert.ToDateTime(doc.FechaRecepcion),
                                                     "notas", doc.Error == null ? "" : doc.Error.Mensaje,"cufe", doc.Cufe};
                        conexBD.Ejecutar(param, "sp_fe_factura_confirmacion");

                    }
                }
                finally
                {
                    conexBD.Close();
                }
            }

        }
        /// <summary>
        /// Maps each row of dt to a Factura. Detail lines are read through BasedeDatos, and a logo
        /// is read from disk. Every row must pass a date cutoff and a serial check first. Any
        /// exception ends the loop: the failing row is logged with state 6 and the documents built
        /// before it are returned.
        /// </summary>
        protected List<Factura> ConstruirFactura(string BasedeDatos, DataTable dt)
        {
            // Holds the label of the step in progress. When a step throws, the catch block writes
            // this label together with the exception message as the row's note.
            string lcEvento = string.Empty;

            DataTable items = new DataTable();
            List<Factura> listado = new List<Factura>();
            Factura documento;

            DocumentoDetalle detalle;
            List<FormatoCampo> listadoCampoFormato;
            FormatoCampo campoFormato;
            // Connection used for the per-document detail queries; it is closed either in the
            // catch block or in finally.
            ConexionBD conexBD = new ConexionBD(BasedeDatos);
            // Carries the current row's CodigoRegistro so the catch block can log the failure
            // against the row that caused it; it starts at 0.
            int registro=0;

            try
            {
                foreach (DataRow row in dt.Rows)
                {
                   lcEvento = string.Empty;
                   // Parsed before the checks below so that a rejected row is logged under its own
                   // id.
                   registro = int.Parse(row["CodigoRegistro"].ToString());
                   
                   // Takes the date part of the row's Fecha (parsed with the current culture) and
                   // compares it with a fixed cutoff parsed with the invariant culture. A date on
                   // or after the cutoff throws, which stops the whole batch and logs this row
                   // with the trial message.
                   if (Convert.ToDateTime(row["Fecha"].ToString()).Date >= Convert.ToDateTime("2024/09/30", CultureInfo.InvariantCulture))
                   {
                       lcEvento = "licencia de prueba";

                       throw new Exception("El periodo de prueba expiro por tiempo"); 
                   }



                   // The serial column must equal a fixed literal exactly (ordinal, case-sensitive
                   // comparison); any other value rejects the row and ends the loop.
                   if (row["NumeroSerialHGI"].ToString() != "SERIAL_LICENCIA_PLACEHOLDER")
                   {
                       lcEvento = "licencia no valida";

                       throw new Exception("Serial de licencia no valido "); 
                   }

                     
                    // From here each assignment is preceded by its own label. For example, if
                    // Valor holds text that decimal.Parse rejects, the note becomes "Campo Valor "
                    // followed by a space and the exception message.
                    documento = new Factura();
                    lcEvento = "Campo CodigoRegistro " + row["CodigoRegistro"].ToString();
                    documento.CodigoRegistro = row["CodigoRegistro"].ToString();
                    lcEvento = "Campo Documento ";
                    // These Parse and Convert calls use the current culture. A DBNull column turns
                    // into an empty string through ToString, and parsing that throws
                    // FormatException, so numeric and date columns must be filled.
                    documento.Documento = long.Parse(row["Documento"].ToString());
                    lcEvento = "Campo DocumentoRef ";
                    documento.DocumentoRef = row["documentoRef"].ToString();
                    lcEvento = "Campo NumeroResolucion ";
                    documento.NumeroResolucion = row["NumeroResolucion"].ToString();
                    lcEvento = "Campo Prefijo ";
                    documento.Prefijo = row["Prefijo"].ToString();
                    lcEvento = "Campo Fecha ";
                    documento.Fecha = Convert.ToDateTime(row["Fecha"].ToString());
                    lcEvento = "Campo FechaVence ";
                    documento.FechaVence = Convert.ToDateTime(row["FechaVence"].ToString());
                    lcEvento = "Campo Cufe ";
                    documento.Cufe = row["Cufe"].ToString();
                    lcEvento = "Campo Nota ";
                    documento.Nota = row["Nota"].ToString();
                    lcEvento = "Campo Moneda ";
                    documento.Moneda = row["Moneda"].ToString();
                    lcEvento = "Campo TipoOperacion ";
                    documento.TipoOperacion = int.Parse(row["TipoOperacion"].ToString());
                    // The issuer object is created before any of its fields are assigned; the
                    // buyer object is created the same way further down.
                    documento.DatosObligado = new HGInetFeAPI.ModeloServicio.General.Tercero();
                    lcEvento = "Campo Facturador_Identificacion";
                    documento.DatosObligado.Identificacion = row["Facturador_Identificacion"].ToString();
                    lcEvento = "Campo Facturador_IdentificacionDv ";
                    documento.DatosObligado.IdentificacionDv = int.Parse(row["Facturador_IdentificacionDv"].ToString());
                    lcEvento = "Campo Facturador_TipoIdentificacion ";
                    documento.DatosObligado.TipoIdentificacion = int.Parse(row["Facturador_TipoIdentificacion"].ToString());
                    lcEvento = "Campo Facturador_TipoPersona ";
                    documento.DatosObligado.TipoPersona = int.Parse(row["Facturador_TipoPersona"].ToString());
                    lcEvento = "Campo Facturador_Regimen ";
                    documento.DatosObligado.Regimen = int.Parse(row["Facturador_Regimen"].ToString());
                    lcEvento = "Campo Facturador_NombreComercial ";
                    documento.DatosObligado.NombreComercial = row["Facturador_NombreComercial"].ToString();
                    lcEvento = "Campo Facturador_Departamento ";
                    documento.DatosObligado.Departamento = row["Facturador_Departamento"].ToString();
                    lcEvento = "Campo Facturador_Ciudad ";
                    documento.DatosObligado.Ciudad = row["Facturador_Ciudad"].ToString();
                    lcEvento = "Campo Facturador_Direccion ";
                    documento.DatosObligado.Direccion = row["Facturador_Direccion"].ToString();
                    lcEvento = "Campo Facturador_Telefono ";
                    documento.DatosObligado.Telefono = row["Facturador_Telefono"].ToString();
                    lcEvento = "Campo Facturador_Email ";
                    documento.DatosObligado.Email = row["Facturador_Email"].ToString();
                    lcEvento = "Campo Facturador_PaginaWeb ";
                    documento.DatosObligado.PaginaWeb = row["Facturador_PaginaWeb"].ToString();
                    lcEvento = "Campo Facturador_CodigoPais ";
                    documento.DatosObligado.CodigoPais = row["Facturador_CodigoPais"].ToString();
                    lcEvento = "Campo Facturador_RazonSocial ";
                    documento.DatosObligado.RazonSocial = row["Facturador_RazonSocial"].ToString();
                    lcEvento = "Campo Facturador_PrimerApellido ";
                    documento.DatosObligado.PrimerApellido = row["Facturador_PrimerApellido"].ToString();
                    lcEvento = "Campo Facturador_SegundoApellido ";
                    documento.DatosObligado.SegundoApellido = row["Facturador_SegundoApellido"].ToString();
                    lcEvento = "Campo Facturador_PrimerNombre ";
                    documento.DatosObligado.PrimerNombre = row["Facturador_PrimerNombre"].ToString();
                    lcEvento = "Campo Facturador_SegundoNombre ";
                    documento.DatosObligado.SegundoNombre = row["Facturador_SegundoNombre"].ToString();
                    lcEvento = "Campo Facturador_RegimenFiscal ";
                    documento.DatosObligado.RegimenFiscal = row["Facturador_RegimenFiscal"].ToString();
                    lcEvento = "Campo Facturador_CodigoCiudad ";
                    documento.DatosObligado.CodigoCiudad = row["Facturador_CodigoCiudad"].ToString();
                    lcEvento = "Campo Facturador_CodigoDepartamento ";
                    documento.DatosObligado.CodigoDepartamento = row["Facturador_CodigoDepartamento"].ToString();
                    lcEvento = "Campo Facturador_CodigoPostal ";
                    documento.DatosObligado.CodigoPostal = row["Facturador_CodigoPostal"].ToString();
                    lcEvento = "Campo Facturador_CodigoTributo ";
                    documento.DatosObligado.CodigoTributo = row["Facturador_CodigoTributo"].ToString();
                    documento.DatosAdquiriente = new HGInetFeAPI.ModeloServicio.General.Tercero();
                    lcEvento = "Campo Cliente_Identificacion ";
                    documento.DatosAdquiriente.Identificacion = row["Cliente_Identificacion"].ToString();
                    lcEvento = "Campo Cliente_IdentificacionDv ";
                    documento.DatosAdquiriente.IdentificacionDv = int.Parse(row["Cliente_IdentificacionDv"].ToString());
                    lcEvento = "Campo Cliente_TipoIdentificacion ";
                    documento.DatosAdquiriente.TipoIdentificacion = int.Parse(row["Cliente_TipoIdentificacion"].ToString());
                    lcEvento = "Campo Cliente_TipoPersona ";
                    documento.DatosAdquiriente.TipoPersona = int.Parse(row["Cliente_TipoPersona"].ToString());
                    lcEvento = "Campo Cliente_Regimen ";
                    documento.DatosAdquiriente.Regimen = int.Parse(row["Cliente_Regimen"].ToString());
                    lcEvento = "Campo Cliente_NombreComercial ";
                    documento.DatosAdquiriente.NombreComercial = row["Cliente_NombreComercial"].ToString();
                    lcEvento = "Campo Cliente_Departamento ";
                    documento.DatosAdquiriente.Departamento = row["Cliente_Departamento"].ToString();
                    lcEvento = "Campo Cliente_Ciudad ";
                    documento.DatosAdquiriente.Ciudad = row["Cliente_Ciudad"].ToString();
                    lcEvento = "Campo Cliente_Direccion ";
                    documento.DatosAdquiriente.Direccion = row["Cliente_Direccion"].ToString();
                    lcEvento = "Campo Cliente_Telefono ";
                    documento.DatosAdquiriente.Telefono = row["Cliente_Telefono"].ToString();
                    lcEvento = "Campo Cliente_Email ";
                    documento.DatosAdquiriente.Email = row["Cliente_Email"].ToString();
                    lcEvento = "Campo Cliente_PaginaWeb ";
                    documento.DatosAdquiriente.PaginaWeb = row["Cliente_PaginaWeb"].ToString();
                    lcEvento = "Campo Cliente_CodigoPais ";
                    documento.DatosAdquiriente.CodigoPais = row["Cliente_CodigoPais"].ToString();
                    lcEvento = "Campo Cliente_RazonSocial ";
                    documento.DatosAdquiriente.RazonSocial = row["Cliente_RazonSocial"].ToString();
                    lcEvento = "Campo Cliente_PrimerApellido ";
                    documento.DatosAdquiriente.PrimerApellido = row["Cliente_PrimerApellido"].ToString();
                    lcEvento = "Campo Cliente_SegundoApellido ";
                    documento.DatosAdquiriente.SegundoApellido = row["Cliente_SegundoApellido"].ToString();
                    lcEvento = "Campo Cliente_PrimerNombre ";
                    documento.DatosAdquiriente.PrimerNombre = row["Cliente_PrimerNombre"].ToString();
                    lcEvento = "Campo Cliente_SegundoNombre ";
                    documento.DatosAdquiriente.SegundoNombre = row["Cliente_SegundoNombre"].ToString();
                    lcEvento = "Campo Cliente_RegimenFiscal ";
                    documento.DatosAdquiriente.RegimenFiscal = row["Cliente_RegimenFiscal"].ToString();
                    lcEvento = "Campo Cliente_CodigoCiudad ";
                    documento.DatosAdquiriente.CodigoCiudad = row["Cliente_CodigoCiudad"].ToString();
                    lcEvento = "Campo Cliente_CodigoDepartamento ";
                    documento.DatosAdquiriente.CodigoDepartamento = row["Cliente_CodigoDepartamento"].ToString();
                    lcEvento = "Campo Cliente_CodigoPostal ";
                    documento.DatosAdquiriente.CodigoPostal = row["Cliente_CodigoPostal"].ToString();
                    lcEvento = "Campo Cliente_CodigoTributo ";
                    documento.DatosAdquiriente.CodigoTributo = row["Cliente_CodigoTributo"].ToString();
                    lcEvento = "Campo Valor ";
                    // Header amounts are copied as given and never recomputed from the detail
                    // lines, so Valor, Total, Neto and the tax columns must already agree with the
                    // lines that the stored procedure returns.
                    documento.Valor = decimal.Parse(row["Valor"].ToString());
                    lcEvento = "Campo ValorSubtotal ";
                    documento.ValorSubtotal = decimal.Parse(row["ValorSubtotal"].ToString());
                    lcEvento = "Campo ValorDescuento ";
                    documento.ValorDescuento = decimal.Parse(row["ValorDescuento"].ToString());
                    lcEvento = "Campo ValorIva ";
                    documento.ValorIva = decimal.Parse(row["ValorIva"].ToString());
                    lcEvento = "Campo ValorReteIva ";
                    documento.ValorReteIva = decimal.Parse(row["ValorReteIva"].ToString());
                    lcEvento = "Campo ValorImpuestoConsumo ";
                    documento.ValorImpuestoConsumo = decimal.Parse(row["ValorImpuestoConsumo"].ToString());
                    
                    lcEvento = "Campo ValorReteFuente ";
                    documento.ValorReteFuente = decimal.Parse(row["ValorReteFuente"].ToString());
                    lcEvento = "Campo ValorReteIca ";
                    documento.ValorReteIca = decimal.Parse(row["ValorReteIca"].ToString());
                    lcEvento = "Campo Total ";
                    documento.Total = decimal.Parse(row["Total"].ToString());
                    lcEvento = "Campo Neto ";
                    documento.Neto = decimal.Parse(row["Neto"].ToString());
                    documento.DocumentoFormato = new Formato();
                    lcEvento = "Campo Formato_Codigo ";
                    documento.DocumentoFormato.Codigo = int.Parse(row["Formato_Codigo"].ToString());
                    lcEvento = "Campo FormaPago ";
                    // FormaPago and TerminoPago are read only for invoices; credit notes do not
                    // set them.
                    documento.FormaPago = int.Parse(row["FormaPago"].ToString());
                    

                    lcEvento = "Campo TerminoPago ";
                    documento.TerminoPago = int.Parse(row["TerminoPago"].ToString());

                    //*Correo por defecto -------------------
                    lcEvento = "Campo Email_default_cliente ";
                    if (row["Email_default_cliente"].ToString()!="")
                    {
                         if (!EmailIsValid(documento.DatosAdquiriente.Email))
                         {
                            documento.DatosAdquiriente.Email= row["Email_default_cliente"].ToString();
                         }
                 
                     }


                    // Created before the query so a document with no returned lines still carries
                    // an empty list rather than null.
                    documento.DocumentoDetalles = new List<DocumentoDetalle>();

                        // Asks sp_fe_facturaElectronica with TranSQL 2 for the lines of this
                        // document. The lookup uses the row's id column, which is separate from
                        // CodigoRegistro, the value used when logging.
                        object[] param = new object[]{"TranSQL", 2,
                                                     "ids", int.Parse(row["id"].ToString()) 
                                                     };
                        items = conexBD.Ejecutar(param, "sp_fe_facturaElectronica");

                    
                        // Each returned row becomes one DocumentoDetalle, in the order the
                        // procedure returns them; zero rows raises no error.
                        foreach (DataRow i in items.Rows)
                        {
                            detalle = new DocumentoDetalle();
                            // The label is built from the line's Codigo, so a failure names the
                            // line; if Codigo itself cannot be parsed, the label keeps the
                            // previous value.
                            lcEvento = "Campo " + int.Parse(i["Codigo"].ToString());
                            detalle.Codigo = int.Parse(i["Codigo"].ToString());
                            lcEvento = "Campo " + detalle.Codigo.ToString() + " ProductoCodigo";
                            detalle.ProductoCodigo = i["ProductoCodigo"].ToString();
                            lcEvento = "Campo " + detalle.Codigo.ToString() + " ProductoNombre";
                            detalle.ProductoNombre = i["ProductoNombre"].ToString();
                            lcEvento = "Campo " + detalle.Codigo.ToString() + " ProductoDescripcion";
                            detalle.ProductoDescripcion = i["ProductoDescripcion"].ToString();
                            lcEvento = "Campo " + detalle.Codigo.ToString() + " Cantidad";
                            detalle.Cantidad = decimal.Parse(i["Cantidad"].ToString());
                            lcEvento = "Campo " + detalle.Codigo.ToString() + " ValorUnitario";
                            detalle.ValorUnitario = decimal.Parse(i["ValorUnitario"].ToString());
                            lcEvento = "Campo " + detalle.Codigo.ToString() + " ValorSubtotal";
                            detalle.ValorSubtotal = decimal.Parse(i["ValorSubtotal"].ToString());
                            lcEvento = "Campo " + detalle.Codigo.ToString() + " ValorImpuestoConsumo";
                            detalle.ValorImpuestoConsumo =decimal.Parse(i["ValorImpuestoConsumo"].ToString());

                            lcEvento = "Campo " + detalle.Codigo.ToString() + " ImpoConsumoPorcentaje";
                            detalle.ImpoConsumoPorcentaje =decimal.Parse(i["ImpoConsumoPorcentaje"].ToString());


                            lcEvento = "Campo " + detalle.Codigo.ToString() + " ValorImpuestoConsumo2";
                            detalle.ValorImpuestoConsumo2 = decimal.Parse(i["ValorImpuestoConsumo2"].ToString());

                            lcEvento = "Campo " + detalle.Codigo.ToString() + "ImpoConsumo2Porcentaje";
                            detalle.ImpoConsumo2Porcentaje = decimal.Parse(i["ImpoConsumo2Porcentaje"].ToString());

                            lcEvento = "Campo " + detalle.Codigo.ToString() + " IvaValor";
                            detalle.IvaValor = decimal.Parse(i["IvaValor"].ToString());
                            lcEvento = "Campo " + detalle.Codigo.ToString() + " IvaPorcentaje";
                            detalle.IvaPorcentaje = decimal.Parse(i["IvaPorcentaje"].ToString());
                            lcEvento = "Campo " + detalle.Codigo.ToString() + " DescuentoValor";
                            detalle.DescuentoValor = decimal.Parse(i["DescuentoValor"].ToString());
                            lcEvento = "Campo " + detalle.Codigo.ToString() + " DescuentoPorcentaje";
                            detalle.DescuentoPorcentaje = decimal.Parse(i["DescuentoPorcentaje"].ToString());
                            lcEvento = "Campo " + detalle.Codigo.ToString() + " UnidadCodigo";
                            detalle.UnidadCodigo = i["UnidadCodigo"].ToString();
                            // These four retention values set no label of their own, so a parse
                            // failure here is reported under the UnidadCodigo label of the same
                            // line.
                            detalle.ReteFuenteValor = decimal.Parse(i["ReteFuenteValor"].ToString());
                            detalle.ReteFuentePorcentaje = decimal.Parse(i["ReteFuentePorcentaje"].ToString());
                            detalle.ReteIcaValor = decimal.Parse(i["ReteIcaValor"].ToString());
                            detalle.ReteIcaPorcentaje = decimal.Parse(i["ReteIcaPorcentaje"].ToString());
                          
                            documento.DocumentoDetalles.Add(detalle);

                        }


                    lcEvento = "Campo Facturador_Responsabilidades";
                    documento.DatosObligado.Responsabilidades = new List<string>();
                    // Splits on '|' without trimming: "A|B" gives two entries, and an empty column
                    // gives one empty string entry.
                    string[] Responsabilidades = row["Facturador_Responsabilidades"].ToString().Split(new char[] { '|' });
                    foreach (string responsabilidad in Responsabilidades)
                    {
                        documento.DatosObligado.Responsabilidades.Add(responsabilidad);
                    }

                   
                    listadoCampoFormato = new List<FormatoCampo>();
                    lcEvento = "Campo Facturador_Logo";
                    // The file name is built from a fixed directory plus the issuer
                    // identification. If the file is missing or unreadable, the Bitmap constructor
                    // throws and the row is logged under the "Campo Facturador_Logo" label.
                    string imagepath = "C:\\smd_files\\bin14\\Logo_"+ row["Facturador_Identificacion"].ToString() + ".png";
                    MemoryStream ms = new MemoryStream();
                    Bitmap btm = new Bitmap(imagepath);
                    // Re-encodes the image as PNG into memory. Dispose comes after Save and
                    // releases the file; the bytes are then base64-encoded for Campo1.
                    btm.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                    btm.Dispose();
                    byte[] imgBytes = ms.ToArray();
                    string logotipo = Convert.ToBase64String(imgBytes);

                    lcEvento = "Campo Campo1";
                    // Campo1 carries only the logo as its Valor and has no Descripcion.
                    campoFormato = new FormatoCampo();
                    campoFormato.Valor = logotipo;
                    campoFormato.Ubicacion = "Campo1";
                    listadoCampoFormato.Add(campoFormato);
                    campoFormato = new FormatoCampo();

                    lcEvento = "Campo Campo2";
                    // Campo2 to Campo4 are each split at the first '|' into Descripcion and Valor.
                    // "Ref|12|A" gives "Ref" and "12|A". Without a '|', IndexOf returns -1,
                    // Substring(0, -1) throws ArgumentOutOfRangeException, and the row is logged
                    // under this field's label.
                    campoFormato.Descripcion = row["Campo2"].ToString().Substring(0, row["Campo2"].ToString().IndexOf("|"));
                    campoFormato.Valor =  row["Campo2"].ToString().Substring(row["Campo2"].ToString().IndexOf("|") + 1);
                    campoFormato.Ubicacion = "Campo2";
                    listadoCampoFormato.Add(campoFormato);
                    campoFormato = new FormatoCampo();

 
                    lcEvento = "Campo Campo3";
                    campoFormato.Descripcion = row["Campo3"].ToString().Substring(0, row["Campo3"].ToString().IndexOf("|"));
                    campoFormato.Valor = row["Campo3"].ToString().Substring(row["Campo3"].ToString().IndexOf("|") + 1);
                    campoFormato.Ubicacion = "Campo3";
                    listadoCampoFormato.Add(campoFormato);
                    campoFormato = new FormatoCampo();

 

                    lcEvento = "Campo Campo4";
                    campoFormato.Descripcion = row["Campo4"].ToString().Substring(0, row["Campo4"].ToString().IndexOf("|"));
                    campoFormato.Valor = row["Campo4"].ToString().Substring(row["Campo4"].ToString().IndexOf("|") + 1);
                    campoFormato.Ubicacion = "Campo4";
                    listadoCampoFormato.Add(campoFormato);
                         
                    // Always four entries, in the fixed order Campo1, Campo2, Campo3, Campo4.
                    documento.DocumentoFormato.CamposPredeterminados = listadoCampoFormato;
                   

                    // Overwrites the shared fields on every row. The lowercase spelling finds the
                    // same column as the check above, because DataTable looks up column names
                    // without regard to case when the name is unique.
                    numeroSerial = row["numeroSerialHGI"].ToString();
                    nitFacturador = row["Facturador_Identificacion"].ToString();
                    // DataKey is the result of Ctl_Utilidades.Encriptar_SHA512 applied to the
                    // serial followed directly by the issuer identification; serial "S1" and
                    // identification "900" give the input "S1900".
                    documento.DataKey = Ctl_Utilidades.Encriptar_SHA512(string.Format("{0}{1}", numeroSerial, nitFacturador));
                    listado.Add(documento);


                }
                // Reached only when every row was built, so the list then has one document per row
                // of dt.
                return listado;
            }
            catch(Exception ex)
            {
               // Closes the detail connection first. conexBD is reassigned on the next line, so
               // finally would otherwise close only the new connection.
               conexBD.Close();
               conexBD = new ConexionBD(ConfigurationManager.ConnectionStrings["FacElectronica"].ConnectionString);
               // Logs the failing row with state 6 and notes made of the last label, a space and
               // the exception message. Unlike the write-back after a send, it passes no process
               // id and no CUFE.
               object[] param = new object[]{"id",registro,"id_estado",6,
                                                     "fecha",DateTime.Now,
                                                     "notas", lcEvento + " " + ex.Message};
                        // If this call throws, the exception leaves the method; finally still
                        // closes the new connection, and no list is returned.
                        conexBD.Ejecutar(param, "sp_fe_factura_confirmacion");

                // Returns the documents built before the failing row, so the caller still sends
                // them. The failing row and every row after it are not built in this run.
                return listado;             
            }
        
            
            finally
            {
                conexBD.Close();
            }
          
        }



        // NOTAS CREDITO

        public void EnviarNotaCredito(string BasedeDatos ,DataTable dt)
        {

            // Same flow as EnviarFactura for credit notes: build, format, send, then record each
            // response with the same confirmation procedure.
            List<DocumentoRespuesta> resultadoLista = new List<DocumentoRespuesta>();
            List<NotaCredito> listado= ConstruirNotaCredito(BasedeDatos,dt);
            if (listado != null && listado.Count > 0)
            {
                
                // Captures the request JSON before the send. The second call after the send
                // overwrites it, so in this path StrRespuesta ends up holding the responses.
                FormatearRespuestaYpeticion(listado);
                resultadoLista = Ctl_Utilidades.EnviarNotaCredito(url_habilitacion, numeroSerial,nitFacturador,  listado, ref  this.StrPeticion, ref this.StrTiempoPet);
           
                // Formats the response list; this is the value of StrRespuesta when the method
                // returns.
                FormatearRespuestaYpeticion(resultadoLista);
                
                
                // Same write-back as for invoices, on the FacElectronica connection, closed in
                // finally even if a call fails midway.
                ConexionBD conexBD = new ConexionBD(ConfigurationManager.ConnectionStrings["FacElectronica"].ConnectionString);
                try
                {

                    foreach (DocumentoRespuesta doc in resultadoLista)
                    {
                        // Parameter layout matches the invoice path, with empty notes when a
                        // response has no Error.
                        object[] param = new object[]{"id", doc.CodigoRegistro,"id_estado",doc.IdEstado,
                                                     "id_proceso", doc.IdProceso,"fecha",Convert.ToDateTime(doc.FechaRecepcion),
                                                     "notas", doc.Error == null ? "" : doc.Error.Mensaje,"cufe", doc.Cufe};
                        
                         

                        conexBD.Ejecutar(param, "sp_fe_factura_confirmacion");

                    }
                }
                finally
                {
                    conexBD.Close();
                }
            }

        }
        /// <summary>
        /// Mirrors ConstruirFactura for credit notes, without the date cutoff or serial checks. It
        /// also reads CufeFactura, Concepto and FechaFinFactura, takes the logo folder from the
        /// Ruta_logo setting, and reads no retention columns on detail lines. As before, the first
        /// exception logs state 6 for the row and returns the partial list.
        /// </summary>
        protected  List<NotaCredito> ConstruirNotaCredito(string BasedeDatos, DataTable dt)
        {
            string lcEvento = string.Empty;

            DataTable items = new DataTable();
            List<NotaCredito> listado = new List<NotaCredito>();
            NotaCredito documento;

            DocumentoDetalle detalle;
            List<FormatoCampo> listadoCampoFormato;
            FormatoCampo campoFormato;
            ConexionBD conexBD = new ConexionBD(BasedeDatos);
            int registro = 0;
            try
            {
                foreach (DataRow row in dt.Rows)
                {

                    documento = new NotaCredito();
                    // Set right after the document object is created, so a failure on any later
                    // field is logged under this row's id; it starts at 0 for the first row.
                    registro = int.Parse(row["CodigoRegistro"].ToString());
                    lcEvento = "Campo CodigoRegistro " + row["CodigoRegistro"].ToString();
                    documento.CodigoRegistro = row["CodigoRegistro"].ToString();
                    lcEvento = "Campo Documento ";
                    documento.Documento = long.Parse(row["Documento"].ToString());
                    lcEvento = "Campo DocumentoRef ";
                    documento.DocumentoRef = row["documentoRef"].ToString();
                    lcEvento = "Campo NumeroResolucion ";
                    documento.NumeroResolucion = row["NumeroResolucion"].ToString();
                    lcEvento = "Campo Prefijo ";
                    documento.Prefijo = row["Prefijo"].ToString();
                    lcEvento = "Campo Fecha ";
                    documento.Fecha = Convert.ToDateTime(row["Fecha"].ToString());
                    lcEvento = "Campo FechaVence ";
                    
                    // FechaFactura is filled from the FechaVence column, and a failure here is
                    // reported under the "Campo FechaVence " label.
                    documento.FechaFactura = Convert.ToDateTime(row["FechaVence"].ToString());

                    lcEvento = "Campo CufeFactura ";
                    // Reads the referenced invoice CUFE from CufeFactura; this path sets no Cufe
                    // of its own.
                    documento.CufeFactura = row["CufeFactura"].ToString();
                    lcEvento = "Campo Nota ";
                    documento.Nota = row["Nota"].ToString();
                    lcEvento = "Campo Moneda ";
                    documento.Moneda = row["Moneda"].ToString();
                    lcEvento = "Campo Concepto ";
                    documento.Concepto = row["Concepto"].ToString();
                    lcEvento = "Campo TipoOperacion ";
                    documento.TipoOperacion = int.Parse(row["TipoOperacion"].ToString());
                    lcEvento = "Campo FechaFinFactura ";
                    // FechaFinFactura is read only for credit notes; a blank value makes
                    // Convert.ToDateTime throw and rejects the row.
                    documento.FechaFinFactura = Convert.ToDateTime(row["FechaFinFactura"].ToString());
                    documento.DatosObligado = new HGInetFeAPI.ModeloServicio.General.Tercero();
                    lcEvento = "Campo Facturador_Identificacion";
                    documento.DatosObligado.Identificacion = row["Facturador_Identificacion"].ToString();
                    lcEvento = "Campo Facturador_IdentificacionDv ";
                    documento.DatosObligado.IdentificacionDv = int.Parse(row["Facturador_IdentificacionDv"].ToString());
                    lcEvento = "Campo Facturador_TipoIdentificacion ";
                    documento.DatosObligado.TipoIdentificacion = int.Parse(row["Facturador_TipoIdentificacion"].ToString());
                    lcEvento = "Campo Facturador_TipoPersona ";
                    documento.DatosObligado.TipoPersona = int.Parse(row["Facturador_TipoPersona"].ToString());
                    lcEvento = "Campo Facturador_Regimen ";
                    documento.DatosObligado.Regimen = int.Parse(row["Facturador_Regimen"].ToString());
                    lcEvento = "Campo Facturador_NombreComercial ";
                    documento.DatosObligado.NombreComercial = row["Facturador_NombreComercial"].ToString();
                    lcEvento = "Campo Facturador_Departamento ";
                    documento.DatosObligado.Departamento = row["Facturador_Departamento"].ToString();
                    lcEvento = "Campo Facturador_Ciudad ";
                    documento.DatosObligado.Ciudad = row["Facturador_Ciudad"].ToString();
                    lcEvento = "Campo Facturador_Direccion ";
                    documento.DatosObligado.Direccion = row["Facturador_Direccion"].ToString();
                    lcEvento = "Campo Facturador_Telefono ";
                    documento.DatosObligado.Telefono = row["Facturador_Telefono"].ToString();
                    lcEvento = "Campo Facturador_Email ";
                    documento.DatosObligado.Email = row["Facturador_Email"].ToString();
                    lcEvento = "Campo Facturador_PaginaWeb ";
                    documento.DatosObligado.PaginaWeb = row["Facturador_PaginaWeb"].ToString();
                    lcEvento = "Campo Facturador_CodigoPais ";
                    documento.DatosObligado.CodigoPais = row["Facturador_CodigoPais"].ToString();
                    lcEvento = "Campo Facturador_RazonSocial ";
                    documento.DatosObligado.RazonSocial = row["Facturador_RazonSocial"].ToString();
                    lcEvento = "Campo Facturador_PrimerApellido ";
                    documento.DatosObligado.PrimerApellido = row["Facturador_PrimerApellido"].ToString();
                    lcEvento = "Campo Facturador_SegundoApellido ";
                    documento.DatosObligado.SegundoApellido = row["Facturador_SegundoApellido"].ToString();
                    lcEvento = "Campo Facturador_PrimerNombre ";
                    documento.DatosObligado.PrimerNombre = row["Facturador_PrimerNombre"].ToString();
                    lcEvento = "Campo Facturador_SegundoNombre ";
                    documento.DatosObligado.SegundoNombre = row["Facturador_SegundoNombre"].ToString();
                    lcEvento = "Campo Facturador_RegimenFiscal ";
                    documento.DatosObligado.RegimenFiscal = row["Facturador_RegimenFiscal"].ToString();
                    lcEvento = "Campo Facturador_CodigoCiudad ";
                    documento.DatosObligado.CodigoCiudad = row["Facturador_CodigoCiudad"].ToString();
                    lcEvento = "Campo Facturador_CodigoDepartamento ";
                    documento.DatosObligado.CodigoDepartamento = row["Facturador_CodigoDepartamento"].ToString();
                    lcEvento = "Campo Facturador_CodigoPostal ";
                    documento.DatosObligado.CodigoPostal = row["Facturador_CodigoPostal"].ToString();
                    lcEvento = "Campo Facturador_CodigoTributo ";
                    documento.DatosObligado.CodigoTributo = row["Facturador_CodigoTributo"].ToString();
                    documento.DatosAdquiriente = new HGInetFeAPI.ModeloServicio.General.Tercero();
                    lcEvento = "Campo Cliente_Identificacion ";
                    documento.DatosAdquiriente.Identificacion = row["Cliente_Identificacion"].ToString();
                    lcEvento = "Campo Cliente_IdentificacionDv ";
                    documento.DatosAdquiriente.IdentificacionDv = int.Parse(row["Cliente_IdentificacionDv"].ToString());
                    lcEvento = "Campo Cliente_TipoIdentificacion ";
                    documento.DatosAdquiriente.TipoIdentificacion = int.Parse(row["Cliente_TipoIdentificacion"].ToString());
                    lcEvento = "Campo Cliente_TipoPersona ";
                    documento.DatosAdquiriente.TipoPersona = int.Parse(row["Cliente_TipoPersona"].ToString());
                    lcEvento = "Campo Cliente_Regimen ";
                    documento.DatosAdquiriente.Regimen = int.Parse(row["Cliente_Regimen"].ToString());
                    lcEvento = "Campo Cliente_NombreComercial ";
                    documento.DatosAdquiriente.NombreComercial = row["Cliente_NombreComercial"].ToString();
                    lcEvento = "Campo Cliente_Departamento ";
                    documento.DatosAdquiriente.Departamento = row["Cliente_Departamento"].ToString();
                    lcEvento = "Campo Cliente_Ciudad ";
                    documento.DatosAdquiriente.Ciudad = row["Cliente_Ciudad"].ToString();
                    lcEvento = "Campo Cliente_Direccion ";
                    documento.DatosAdquiriente.Direccion = row["Cliente_Direccion"].ToString();
                    lcEvento = "Campo Cliente_Telefono ";
                    documento.DatosAdquiriente.Telefono = row["Cliente_Telefono"].ToString();
                    lcEvento = "Campo Cliente_Email ";
                    documento.DatosAdquiriente.Email = row["Cliente_Email"].ToString();
                    lcEvento = "Campo Cliente_PaginaWeb ";
                    documento.DatosAdquiriente.PaginaWeb = row["Cliente_PaginaWeb"].ToString();
                    lcEvento = "Campo Cliente_CodigoPais ";
                    documento.DatosAdquiriente.CodigoPais = row["Cliente_CodigoPais"].ToString();
                    lcEvento = "Campo Cliente_RazonSocial ";
                    documento.DatosAdquiriente.RazonSocial = row["Cliente_RazonSocial"].ToString();
                    lcEvento = "Campo Cliente_PrimerApellido ";
                    documento.DatosAdquiriente.PrimerApellido = row["Cliente_PrimerApellido"].ToString();
                    lcEvento = "Campo Cliente_SegundoApellido ";
                    documento.DatosAdquiriente.SegundoApellido = row["Cliente_SegundoApellido"].ToString();
                    lcEvento = "Campo Cliente_PrimerNombre ";
                    documento.DatosAdquiriente.PrimerNombre = row["Cliente_PrimerNombre"].ToString();
                    lcEvento = "Campo Cliente_SegundoNombre ";
                    documento.DatosAdquiriente.SegundoNombre = row["Cliente_SegundoNombre"].ToString();
                    lcEvento = "Campo Cliente_RegimenFiscal ";
                    documento.DatosAdquiriente.RegimenFiscal = row["Cliente_RegimenFiscal"].ToString();
                    lcEvento = "Campo Cliente_CodigoCiudad ";
                    documento.DatosAdquiriente.CodigoCiudad = row["Cliente_CodigoCiudad"].ToString();
                    lcEvento = "Campo Cliente_CodigoDepartamento ";
                    documento.DatosAdquiriente.CodigoDepartamento = row["Cliente_CodigoDepartamento"].ToString();
                    lcEvento = "Campo Cliente_CodigoPostal ";
                    documento.DatosAdquiriente.CodigoPostal = row["Cliente_CodigoPostal"].ToString();
                    lcEvento = "Campo Cliente_CodigoTributo ";
                    documento.DatosAdquiriente.CodigoTributo = row["Cliente_CodigoTributo"].ToString();
                    lcEvento = "Campo Valor ";
                    documento.Valor = decimal.Parse(row["Valor"].ToString());
                    lcEvento = "Campo ValorSubtotal ";
                    documento.ValorSubtotal = decimal.Parse(row["ValorSubtotal"].ToString());
                    lcEvento = "Campo ValorDescuento ";
                    documento.ValorDescuento = decimal.Parse(row["ValorDescuento"].ToString());
                    lcEvento = "Campo ValorIva ";
                    documento.ValorIva = decimal.Parse(row["ValorIva"].ToString());
                    lcEvento = "Campo ValorReteIva ";
                    documento.ValorReteIva = decimal.Parse(row["ValorReteIva"].ToString());
                    lcEvento = "Campo ValorImpuestoConsumo ";
                    documento.ValorImpuestoConsumo = decimal.Parse(row["ValorImpuestoConsumo"].ToString());

                    lcEvento = "Campo ValorReteFuente ";
                    documento.ValorReteFuente = decimal.Parse(row["ValorReteFuente"].ToString());
                    lcEvento = "Campo ValorReteIca ";
                    documento.ValorReteIca = decimal.Parse(row["ValorReteIca"].ToString());
                    lcEvento = "Campo Total ";
                    documento.Total = decimal.Parse(row["Total"].ToString());
                    lcEvento = "Campo Neto ";
                    documento.Neto = decimal.Parse(row["Neto"].ToString());
                    documento.DocumentoFormato = new Formato();
                    lcEvento = "Campo Formato_Codigo ";
                    documento.DocumentoFormato.Codigo = int.Parse(row["Formato_Codigo"].ToString());
                    

                    //*Correo por defecto -------------------
                    lcEvento = "Campo Email_default_cliente ";
                    // Same rule as for invoices: the default is applied only when it is non-empty
                    // and the current client email fails EmailIsValid.
                    if (row["Email_default_cliente"].ToString() != "")
                    {
                        if (!EmailIsValid(documento.DatosAdquiriente.Email))
                        {
                            documento.DatosAdquiriente.Email = row["Email_default_cliente"].ToString();
                        }

                    }


                    documento.DocumentoDetalles = new List<DocumentoDetalle>();

                    // Same detail query as for invoices, keyed by the row's id column.
                    object[] param = new object[]{"TranSQL", 2,
                                                     "ids", int.Parse(row["id"].ToString()) 
                                                     };
                    items = conexBD.Ejecutar(param, "sp_fe_facturaElectronica");


                    foreach (DataRow i in items.Rows)
                    {
                        detalle = new DocumentoDetalle();
                        lcEvento = "Campo " + int.Parse(i["Codigo"].ToString());
                        detalle.Codigo = int.Parse(i["Codigo"].ToString());
                        lcEvento = "Campo " + detalle.Codigo.ToString() + "ProductoCodigo";
                        detalle.ProductoCodigo = i["ProductoCodigo"].ToString();
                        lcEvento = "Campo " + detalle.Codigo.ToString() + "ProductoNombre";
                        detalle.ProductoNombre = i["ProductoNombre"].ToString();
                        lcEvento = "Campo " + detalle.Codigo.ToString() + "ProductoDescripcion";
                        detalle.ProductoDescripcion = i["ProductoDescripcion"].ToString();
                        lcEvento = "Campo " + detalle.Codigo.ToString() + "Cantidad";
                        detalle.Cantidad = decimal.Parse(i["Cantidad"].ToString());
                        lcEvento = "Campo " + detalle.Codigo.ToString() + "ValorUnitario";
                        detalle.ValorUnitario = decimal.Parse(i["ValorUnitario"].ToString());
                        lcEvento = "Campo " + detalle.Codigo.ToString() + "ValorSubtotal";
                        detalle.ValorSubtotal = decimal.Parse(i["ValorSubtotal"].ToString());
                        lcEvento = "Campo " + detalle.Codigo.ToString() + "ValorImpuestoConsumo";
                        detalle.ValorImpuestoConsumo = decimal.Parse(i["ValorImpuestoConsumo"].ToString());

                        lcEvento = "Campo " + detalle.Codigo.ToString() + "ImpoConsumoPorcentaje";
                        detalle.ImpoConsumoPorcentaje =decimal.Parse(i["ImpoConsumoPorcentaje"].ToString());


                        lcEvento = "Campo " + detalle.Codigo.ToString() + "ValorImpuestoConsumo2";
                        detalle.ValorImpuestoConsumo2 = decimal.Parse(i["ValorImpuestoConsumo2"].ToString());

                        lcEvento = "Campo " + detalle.Codigo.ToString() + "ImpoConsumo2Porcentaje";
                        detalle.ImpoConsumo2Porcentaje = decimal.Parse(i["ImpoConsumo2Porcentaje"].ToString());



                        lcEvento = "Campo " + detalle.Codigo.ToString() + "IvaValor";
                        detalle.IvaValor = decimal.Parse(i["IvaValor"].ToString());
                        lcEvento = "Campo " + detalle.Codigo.ToString() + "IvaPorcentaje";
                        detalle.IvaPorcentaje = decimal.Parse(i["IvaPorcentaje"].ToString());
                        lcEvento = "Campo " + detalle.Codigo.ToString() + "DescuentoValor";
                        detalle.DescuentoValor = decimal.Parse(i["DescuentoValor"].ToString());
                        lcEvento = "Campo " + detalle.Codigo.ToString() + "DescuentoPorcentaje";
                        detalle.DescuentoPorcentaje = decimal.Parse(i["DescuentoPorcentaje"].ToString());
                        lcEvento = "Campo " + detalle.Codigo.ToString() + "UnidadCodigo";
                        detalle.UnidadCodigo = i["UnidadCodigo"].ToString();
                        // Credit-note lines leave the ReteFuente and ReteIca fields unset, because
                        // those columns are not read here.
                        documento.DocumentoDetalles.Add(detalle);

                    }


                    lcEvento = "Campo Facturador_Responsabilidades";
                    documento.DatosObligado.Responsabilidades = new List<string>();
                    // Same split as for invoices: a '|'-separated list with no trimming, and one
                    // empty entry when the column is empty.
                    string[] Responsabilidades = row["Facturador_Responsabilidades"].ToString().Split(new char[] { '|' });
                    foreach (string responsabilidad in Responsabilidades)
                    {
                        documento.DatosObligado.Responsabilidades.Add(responsabilidad);
                    }


                    listadoCampoFormato = new List<FormatoCampo>();
                    lcEvento = "Campo Facturador_Identificacion";
                    // Ruta_logo is concatenated directly, so it must end with a path separator:
                    // "C:\logos\" gives "C:\logos\Logo_900.png". If the setting is missing,
                    // AppSettings returns null, ToString throws, and the row is logged under the
                    // "Campo Facturador_Identificacion" label.
                    string imagepath = ConfigurationManager.AppSettings["Ruta_logo"].ToString()+ "Logo_" + row["Facturador_Identificacion"].ToString() + ".png";
                    MemoryStream ms = new MemoryStream();
                    Bitmap btm = new Bitmap(imagepath);
                    btm.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                    btm.Dispose();
                    byte[] imgBytes = ms.ToArray();
                    string logotipo = Convert.ToBase64String(imgBytes);

                    lcEvento = "Campo Campo1";
                    campoFormato = new FormatoCampo();
                    campoFormato.Valor = logotipo;
                    campoFormato.Ubicacion = "Campo1";
                    listadoCampoFormato.Add(campoFormato);
                    campoFormato = new FormatoCampo();

                    lcEvento = "Campo Campo2";
                    // Same "description|value" split as for invoices: Descripcion is the text
                    // before the first '|' and Valor is everything after it, and a value with no
                    // '|' throws and rejects the row.
                    campoFormato.Descripcion = row["Campo2"].ToString().Substring(0, row["Campo2"].ToString().IndexOf("|"));
                    campoFormato.Valor = row["Campo2"].ToString().Substring(row["Campo2"].ToString().IndexOf("|") + 1);
                    campoFormato.Ubicacion = "Campo2";
                    listadoCampoFormato.Add(campoFormato);
                    campoFormato = new FormatoCampo();


                    lcEvento = "Campo Campo3";
                    campoFormato.Descripcion = row["Campo3"].ToString().Substring(0, row["Campo3"].ToString().IndexOf("|"));
                    campoFormato.Valor = row["Campo3"].ToString().Substring(row["Campo3"].ToString().IndexOf("|") + 1);
                    campoFormato.Ubicacion = "Campo3";
                    listadoCampoFormato.Add(campoFormato);
                    campoFormato = new FormatoCampo();



                    lcEvento = "Campo Campo4";
                    campoFormato.Descripcion = row["Campo4"].ToString().Substring(0, row["Campo4"].ToString().IndexOf("|"));
                    campoFormato.Valor = row["Campo4"].ToString().Substring(row["Campo4"].ToString().IndexOf("|") + 1);
                    campoFormato.Ubicacion = "Campo4";
                    listadoCampoFormato.Add(campoFormato);

                    // The same four-entry layout as for invoices, with the logo in Campo1.
                    documento.DocumentoFormato.CamposPredeterminados = listadoCampoFormato;
                    // Overwrites the shared serial and identification for the send, exactly as in
                    // the invoice path.
                    numeroSerial = row["numeroSerialHGI"].ToString(); 
                    nitFacturador = row["Facturador_Identificacion"].ToString();
                    // Same DataKey input: the serial followed directly by the identification.
                    documento.DataKey = Ctl_Utilidades.Encriptar_SHA512(string.Format("{0}{1}", numeroSerial, nitFacturador));

                    listado.Add(documento);


                }
                return listado;
            }
            catch (Exception ex)
            {
                // Closed before reassignment for the same reason as in the invoice path: finally
                // sees only the new connection.
                conexBD.Close();
                conexBD = new ConexionBD(ConfigurationManager.ConnectionStrings["FacElectronica"].ConnectionString);
                // Same state-6 failure note as for invoices, keyed by the last parsed
                // CodigoRegistro.
                object[] param = new object[]{"id",registro,"id_estado",6,
                                                     "fecha",DateTime.Now,
                                                     "notas", lcEvento + " " + ex.Message};
                conexBD.Ejecutar(param, "sp_fe_factura_confirmacion");

                // Partial list: documents built before the failure are still sent by
                // EnviarNotaCredito.
                return listado;
            }


            finally
            {
                conexBD.Close();
            }

        }
        /// <summary>
        /// Generic so that both request lists and DocumentoRespuesta lists go through the same
        /// formatting; each call replaces StrRespuesta, and nothing is returned.
        /// </summary>
        public void FormatearRespuestaYpeticion<T>(List<T> respuesta)
        {
           
           // Json.NET's default serialization is compact, single-line JSON.
           StrRespuesta  = JsonConvert.SerializeObject(respuesta);
            // Parsing the JSON back to a JToken and rendering it with Formatting.Indented gives
            // readable multi-line text; an empty list yields "[]".
            StrRespuesta = JToken.Parse(StrRespuesta.ToString()).ToString(Formatting.Indented);
            
        }


        /// <summary>
        /// Holds "" until the first FormatearRespuestaYpeticion call.
        /// </summary>
        public  string StrRespuesta = "";
        //Validar correo

        public static bool EmailIsValid(string email)
        {
            // Matches word characters with optional '-', '+', '.' or apostrophe separated parts,
            // then '@', then a domain containing at least one dot-separated part.
            string expression = @"\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*";
            // IsMatch succeeds if a match occurs anywhere in the string, so it cannot reject
            // surrounding text on its own; the Replace step below does that. A null email makes
            // Regex.IsMatch throw ArgumentNullException, and an empty string gives false.
            if (Regex.IsMatch(email, expression))
            {
                if (Regex.Replace(email, expression, string.Empty).Length == 0)
                {
                    return true;
                }
            }
            return false;
        }


       
        public class objprueba
        {
            public string documento { get; set; }
        }
   }
}
