using System;
using System.Threading.Tasks;
using item.ControllerCore;
using item.FenriVo.Models.InitialOperationNew;

namespace item.FenriVo.Services
{
    /// <summary>
    /// The controller service the view models call: connection, and the controller objects.
    /// </summary>
    public interface IServiceInterface
    {
        event EventHandler Connected;

        event EventHandler Disconnected;

        bool IsConnected { get; }

        void Connect(ComDeviceType deviceType, bool showErrors);

        void Disconnect();

        T GetComObjectValue<T>(ComObjectType objectId);

        void WriteComObject(ComObjectType objectId, object value);

        MotorConfiguration GetMotorConfiguration();

        Task SetMotorConfiguration(int axisApplicationType, int motorSpot, bool isDirectionInverted);

        bool GetIsDirectionInverted(int axisApplicationType, int motorSpot);
    }
}
