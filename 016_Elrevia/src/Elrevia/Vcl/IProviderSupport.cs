/*
 * Provider contract for a data set: transaction start and end, statement execution, access to
 * parameters, keys, indexes and table name, SQL capability queries, and applying one update record
 * from a delta data set. Every member is abstract, so any implementation has to supply all of
 * them.
 */
using System;
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [GuidAttribute("7AF8F684-0660-47B5-A1B3-E168D2ACB908")]
    public interface IProviderSupport
    {
        void PSEndTransaction(bool Commit);
        void PSExecute();
        /// <summary>
        /// ResultSet is passed by ref, so the implementation can hand back a result object; the
        /// statement also receives its parameters.
        /// </summary>
        int PSExecuteStatement([System.Runtime.InteropServices.In] string ASQL, TParams AParams, ref object ResultSet);
        void PSGetAttributes(TList List);
        TIndexDef PSGetDefaultOrder();
        string PSGetKeyFields();
        TParams PSGetParams();
        string PSGetQuoteChar();
        string PSGetTableName();
        /// <summary>
        /// The declared default value ORs all six listed index options together.
        /// </summary>
        TIndexDefs PSGetIndexDefs([System.Runtime.InteropServices.DefaultParameterValue(TIndexOptions.ixPrimary | TIndexOptions.ixUnique | TIndexOptions.ixDescending | TIndexOptions.ixCaseInsensitive | TIndexOptions.ixExpression | TIndexOptions.ixNonMaintained)] TIndexOptions IndexTypes);
        /// <summary>
        /// Receives the raised exception and the previous EUpdateError, and returns an
        /// EUpdateError.
        /// </summary>
        EUpdateError PSGetUpdateException(System.Exception E, EUpdateError Prev);
        bool PSInTransaction();
        bool PSIsSQLBased();
        bool PSIsSQLSupported();
        void PSReset();
        void PSSetParams(TParams AParams);
        void PSSetCommandText([System.Runtime.InteropServices.In] string CommandText);
        void PSStartTransaction();
        /// <summary>
        /// Takes the kind of update plus a delta data set, and returns a bool.
        /// </summary>
        bool PSUpdateRecord(TUpdateKind UpdateKind, TDataSet Delta);
    }
}
