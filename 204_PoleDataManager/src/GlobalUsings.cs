// The light pole data classes 204 names in namespace LightPoleData are 037's (C3DLightPoleData), built once there.
global using LightPoleData = C3DLightPoleData;
