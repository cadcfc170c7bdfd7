// This program reads its configuration with 083's ApplicationConfig (the copy of the class 083 holds, compiled in
// here): the program names it ApplicationConfig, and the class names the program's Application by its simple name,
// which in this build is BRIVABEX.Application.
global using ApplicationConfig = Peltelin.ApplicationConfig;
global using Application = BRIVABEX.Application;
