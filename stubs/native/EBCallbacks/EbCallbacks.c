/*
 * Stand-in for EbCallbacks.dll: Jalmedor.SDKInterop names the EBCallbacks bridge library under
 * this spelling too (EasyBiometry.EB_DLL_PATH), and Linux names are case-sensitive. This library
 * holds no code of its own: it needs libEBCallbacks.so (found beside it), so every call made
 * through this name reaches the one EBCallbacks instance and its events.
 */
