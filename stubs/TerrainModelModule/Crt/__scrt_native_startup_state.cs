// Stand-in for the C runtime's __scrt_native_startup_state (global namespace): how far native start-up of a module got.
public enum __scrt_native_startup_state
{
    __scrt_native_startup_not_started = 0,
    __scrt_native_startup_initializing = 1,
    __scrt_native_startup_initialized = 2,
}
