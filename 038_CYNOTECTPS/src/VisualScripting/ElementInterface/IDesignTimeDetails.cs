/*
 * Design-time editor contract: a WPF view over editable data of a declared type, with validity
 * reporting and calls to keep or drop the pending edits.
 */
using System;
using System.Windows.Controls;
using CYNOTEC.TPS.Common.Model.Types;

namespace CYNOTEC.TPS.VisualScripting.ElementInterface
{
    public interface IDesignTimeDetails
    {
        UserControl View { get; }

        object Data { get; set; }

        Type DataType { get; }

        Type[] IncomingType { get; set; }

        DoseValue.DoseUnit EclipseDoseUnit { get; set; }

        bool IsContentValid { get; }

        void SaveChanges();

        void DiscardChanges();
    }
}
