using System;
using System.Collections.Generic;
using CynoDor.SharedUI.Services.Contracts;

namespace CynoDor.SharedUI.Services
{
    /// <summary>
    /// Marks a dialog service that view models get from the ServiceManager.
    /// </summary>
    public interface IService
    {
    }

    /// <summary>
    /// One service instance per contract; view models ask for the contract, the program registers
    /// the implementation (tests can register their own).
    /// </summary>
    public static class ServiceManager
    {
        private static readonly Dictionary<Type, IService> Services = new Dictionary<Type, IService>();

        public static void RegisterService<T>(T service) where T : IService
        {
            Services[typeof(T)] = service;
        }

        /// <summary>
        /// Throws KeyNotFoundException for a contract nobody registered.
        /// </summary>
        public static T GetService<T>() where T : IService
        {
            return (T)Services[typeof(T)];
        }

        /// <summary>
        /// The message box and folder browser of this library.
        /// </summary>
        public static void RegisterDefaultServices()
        {
            RegisterService<IMessageBoxService>(new MessageBoxService());
            RegisterService<IFolderBrowserService>(new FolderBrowserService());
        }
    }
}
