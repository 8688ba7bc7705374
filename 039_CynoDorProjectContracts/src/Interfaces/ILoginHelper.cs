/*
 * Contract for login and startup steps: user setup, database, customer id and application path
 * checks, with a settable Errors list. Only CheckAppPath returns a result, as a BoolResult.
 */
using System.Collections.Generic;
using CynoDor.Project.Contracts.DataTypes;

namespace CynoDor.Project.Contracts.Interfaces
{
    public interface ILoginHelper
    {
        List<string> Errors { get; set; }
        void ShowAbout();
        void StartManagement();
        void InitUser(string userName, bool showMessage = true);
        void CheckDatabase();
        void CheckCustomerId();
        BoolResult CheckAppPath();
    }
}
