using System;
namespace PlaceBlockGroup
{
    /// <summary>
    /// Классу, который чем-либо занят, можно регистрировать колбэки на сообщения об ошибках, выводе информационной строки и прочие вещи 
    /// </summary>
    public interface IMessageGenerator
    {
        /// <summary>
        /// Информационное сообщение
        /// </summary>
        void SendMessage(string message);
        /// <summary>
        /// Исключительное событие
        /// </summary>
        void SendExceptionMessage(Exception ex);
    }

}
