// The QuaneVel and PACTware names stand for the same interop types. Each pair is declared once,
// under its PACTware name; the QuaneVel names used in this part point to it here.
global using QuaneVelConfigDTM = WelraTo.PACTwareConfigDTM;
global using QuaneVelConfigDTMs = WelraTo.PACTwareConfigDTMs;
global using QuaneVelParameters = WelraTo.PACTwareParameters;
global using QuaneVelParameter = WelraTo.PACTwareParameter;
global using _QuaneVelParameters = WelraTo._PACTwareParameters;
global using __QuaneVelConfigDTM = WelraTo.__PACTwareConfigDTM;
global using __QuaneVelConfigDTM_Event = WelraTo.__PACTwareConfigDTM_Event;
global using __QuaneVelConfigDTM_BusyEventHandler = WelraTo.__PACTwareConfigDTM_BusyEventHandler;
global using __QuaneVelConfigDTM_ChangeEventHandler = WelraTo.__PACTwareConfigDTM_ChangeEventHandler;
global using __QuaneVelConfigDTM_ConnectRequestEventHandler = WelraTo.__PACTwareConfigDTM_ConnectRequestEventHandler;
global using __QuaneVelConfigDTM_ProtocollEventHandler = WelraTo.__PACTwareConfigDTM_ProtocollEventHandler;
