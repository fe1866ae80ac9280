using System.Data;
using System.Data.SqlClient;

namespace Integracion
{
    /// <summary>
    /// Holds one connection, opened in the constructor and kept open until Close. Every call runs a
    /// stored procedure on it.
    /// </summary>
    public class ConexionBD
    {
        protected SqlConnection SqlCon;

        public ConexionBD(string cadenaConexion)
        {
            SqlCon = new SqlConnection(cadenaConexion);
            SqlCon.Open();
        }

        /// <summary>
        /// param is a flat list of name/value pairs, with names given without "@". Returns the
        /// procedure's first result table, or null when it returns none.
        /// </summary>
        public DataTable Ejecutar(object[] param, string procedimiento)
        {
            SqlCommand SqlCmd = new SqlCommand(procedimiento, SqlCon);
            SqlCmd.CommandType = CommandType.StoredProcedure;
            for (int i = 0; i < param.Length; i += 2)
                SqlCmd.Parameters.Add(new SqlParameter("@" + param[i].ToString(), param[i + 1]));

            DataSet Ds = new DataSet();
            new SqlDataAdapter(SqlCmd).Fill(Ds);
            return Ds.Tables.Count > 0 ? Ds.Tables[0] : null;
        }

        public void Close()
        {
            if (SqlCon != null)
            {
                SqlCon.Close();
                SqlCon.Dispose();
            }
        }
    }
}
