/*
 * Sends electronic invoices and credit notes for one database chosen on the command line. Main
 * joins its arguments and splits them on ';'. The first part is the document list, with '|' turned
 * into ','. A part mentioning DATABASE or CATALOG gives the database name, which is put into the
 * "myConnection" connection string in place of NombreBaseDatos. It then fetches the batch from
 * sp_fe_facturaElectronica over one ConexionBD, hands rows with sw 0 or 1 to
 * Documentos.EnviarFactura and rows with sw 2 to Documentos.EnviarNotaCredito, and reports errors
 * on standard error with exit code 1.
 */
using System;
using System.Linq;
using System.Data;

using Integracion;

namespace IntegracionBelroRel
{
    class Program
    {
        static void Main(string[] args)
        {            
            string Consulta = String.Empty;
            string BasedeDatos = String.Empty;
            

            // Arguments are joined with no separator, so "110|111;DATABASE=dms_smd_pos" gives the
            // parts "110|111" and "DATABASE=dms_smd_pos", hence Consulta "110,111" and the name
            // "dms_smd_pos".
            string[] sMetodos = String.Concat(args).Split(';');
            // Consulta is always taken from the first part, whichever part matched; when no part
            // names a database it stays empty and nothing is sent.
            for (int iii = 0; iii < sMetodos.Length; iii++)
            {
                if (sMetodos[iii].ToUpper().Contains("DATABASE"))
                {
                    Consulta = sMetodos[0].Replace("|", ",");
                    // Substring(9) skips the nine characters of "DATABASE=", whatever their case.
                    BasedeDatos = sMetodos[iii].Substring(9);
                    break;
                }
                else
                    if (sMetodos[iii].ToUpper().Contains("CATALOG"))
                    {
                        Consulta = sMetodos[0].Replace("|", ",");
                        BasedeDatos = sMetodos[iii].Substring(15);
                        break;
                    }
            }
            
            // From here BasedeDatos holds the whole connection string, not just the name, and that
            // is what the send methods receive.
            BasedeDatos = System.Configuration.ConfigurationManager.ConnectionStrings["myConnection"].ConnectionString.Replace("NombreBaseDatos",BasedeDatos);


            Documentos documento = new Documentos();
            DataTable tabla = new DataTable();
            DataTable tablaXColumn = new DataTable();
            // The one connection serves every batch and is closed in the finally block.
            ConexionBD CnnBD = new ConexionBD(BasedeDatos);         
            int iCorrelativo = 0;

            try
            {
                if (!String.IsNullOrEmpty(Consulta) && !String.IsNullOrEmpty(BasedeDatos))
                {                    
                    // iCorrelativo is 1 on the first call and the loop condition lets it reach 6,
                    // so at most six batches are fetched, and only when Consulta is "0"; any other
                    // list is fetched once.
                    do
                    {
                        iCorrelativo = iCorrelativo + 1;
                        object[] param = { "TranSQL", 1, "ids", Consulta}; 
                        tabla = CnnBD.Ejecutar(param, "sp_fe_facturaElectronica");
                        
                        if (tabla != null && tabla.Rows.Count > 0)
                        {

                            try
                            {
                                // Invoice rows are copied into their own table so the send method
                                // sees only sw 0 or 1.
                                tablaXColumn = tabla.Select("sw in (0,1)").CopyToDataTable();
                                if (tablaXColumn.Rows.Count > 0)
                                {
                                    documento.EnviarFactura(BasedeDatos, tablaXColumn);
                                }
                                tablaXColumn.Clear();
                            }
                            catch (Exception ex1)
                            {
                                // A batch without invoices also ends here, from CopyToDataTable.
                                if (tabla.Select("sw in (0,1)").Length > 0)
                                {
                                    Console.Error.WriteLine(ex1.Message);
                                    Environment.ExitCode = 1;
                                }
                            }

                            // This pass runs even when the invoice pass failed, because each pass
                            // has its own catch.
                            try
                            {
                                tablaXColumn = tabla.Select("sw = 2").CopyToDataTable();
                                if (tablaXColumn.Rows.Count > 0)
                                {
                                    documento.EnviarNotaCredito(BasedeDatos, tablaXColumn);
                                }
                            }
                            catch (Exception ex2)
                            {
                                // As in the invoice pass, an empty selection is not reported as an
                                // error.
                                if (tabla.Select("sw = 2").Length > 0)
                                {
                                    Console.Error.WriteLine(ex2.Message);
                                    Environment.ExitCode = 1;
                                }
                            }
                           
                        }
                    } while (tabla != null && tabla.Rows.Count > 0 && Consulta == "0" && iCorrelativo <= 5);                   
                }

            }
            catch (Exception ex)
            {
                // Reached by a failing call to the procedure or any error outside the two send
                // blocks; the loop stops here.
                Console.Error.WriteLine(ex.Message);
                Environment.ExitCode = 1;
            }
            finally
            {
                // Runs on success and on failure alike; tabla may be null when the procedure
                // returned no table.
                CnnBD.Close();
                if (tabla != null)
                    tabla.Dispose();
                tablaXColumn.Dispose();
                System.Windows.Forms.Application.Exit();

            }
            
            System.Windows.Forms.Application.Exit();
        }
    }
}
